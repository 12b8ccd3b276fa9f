Imports SpreadsheetGear.Windows.Forms
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports System.IO
Imports FunzioniComuni
Imports System.Xml


''' <summary>
''' Each walker in this class recognises controls by their concrete type in a chain of TypeOf tests,
''' and the first branch that matches wins. A control class that is not named in a chain is skipped
''' by that walker: layout, clearing, loading, saving or table creation. A new control type
''' therefore needs a branch in each of these chains before it takes part.
''' </summary>
Public Class ConfigurazioniSoftware

#Region " Enumerations "

#End Region

#Region " Variables "

    ' OGGETTO PER LA GESTIONE DEL LOG
    Private ReadOnly _GestioneLog As New LOG
    ' OGGETTO PER I DATI GENERALI COSTANTI NELL'APPLICAZIONE (CREATO UNA SOLA VOLTA)
    Private _Constants As New ConstantsClass
    ' OGGETTO PER L'UTENTE CORRENTE (fatto static)
    Private _CurrentUser As New User
    ' OGGETTO PER LE OPZIONI (dell'utente corrente)
    Private _CurrentOptions As New Opzioni
    ' lista di descrizioni in lingua 
    Public DescrizioniInLingua As Dictionary(Of Integer, String)
    ' form di avvio dell'applicazione
    Public frmAvvio As Form

#End Region

#Region "Ables "


#End Region

#Region " Properties "

    ''' <summary>
    ''' Nuova Gestione Log
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GestioneLog() As LOG
        Get
            ' The log object is created once with this instance and the property has no setter, so
            ' every caller shares the same log; FastOpenXml records each XML file name through it
            ' before reading.
            Return _GestioneLog
        End Get
    End Property

    ''' <summary>
    ''' Dati del Software
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Constants() As ConstantsClass
        Get
            ' The product name compared by the licence and trial properties, the message indexes
            ' used for dialog texts and grid or link messages, and the screen scaling factors used
            ' in sizing are all read from this one object.
            Return _Constants
        End Get
    End Property

    ''' <summary>
    ''' Percorso della directory principale
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MainDirectory() As String
        Get
            ' Read from the process's current directory on every access, not from the executable's
            ' folder, so this path and every folder property built on it follow any later change
            ' of the current directory.
            Return My.Computer.FileSystem.CurrentDirectory
        End Get
    End Property

    ''' <summary>
    ''' Percorso della cartella dei files xml
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PercorsoFilesXML() As String
        Get
            ' XML files and the help files opened by Help_Avvia sit directly in the main
            ' directory; the trailing backslash lets callers append a bare file name.
            Return MainDirectory & "\"
        End Get
    End Property

    ''' <summary>
    ''' Percorso della cartella dei database
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PercorsoFilesDB() As String
        Get
            ' Root of the data folders: GetAnniDefiniti scans its numeric subfolders, and the
            ' photo, logo, attachment, supplier and warehouse paths below are built on it, so they
            ' all move together with the main directory.
            Return MainDirectory & "\Dati\"
        End Get
    End Property

    ''' <summary>
    ''' Percorso della cartella dei files pdf
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PercorsoFilesPdf() As String
        Get
            ' Like the other folder properties, this only builds the string; nothing here checks
            ' that the folder exists or creates it.
            Return MainDirectory & "\Pdf\"
        End Get
    End Property

    ''' <summary>
    ''' Percorso della cartella dei files doc
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PercorsoFilesDoc() As String
        Get
            Return MainDirectory & "\Doc\"
        End Get
    End Property

    ''' <summary>
    ''' Percorso dei files foto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PercorsoFilesFoto() As String
        Get
            ' Subfolders of Dati reuse its trailing backslash, so only the subfolder name and its
            ' own closing backslash are added here.
            Return PercorsoFilesDB & "Foto\"
        End Get
    End Property

    ''' <summary>
    ''' Percorso dei logo per la stampa dei documenti
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PercorsoFilesLoghi() As String
        Get
            Return PercorsoFilesDB & "Loghi\"
        End Get
    End Property

    ''' <summary>
    ''' Percorso dei files allegati
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PercorsoFilesAllegati() As String
        Get
            Return PercorsoFilesDB & "Files\"
        End Get
    End Property

    ''' <summary>
    ''' Percorso della cartella dei documenti dei fornitori
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PercorsoFilesFornitori() As String
        Get
            Return PercorsoFilesDB & "Fornitori\"
        End Get
    End Property

    ''' <summary>
    ''' Percorso dei Files del Magazzino
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PercorsoFilesMagazzino() As String
        Get
            Return PercorsoFilesDB & "Magazzino\"
        End Get
    End Property

    ''' <summary>
    ''' Utente corrente
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CurrentUser() As User
        Get
            Return _CurrentUser
        End Get
        Set(ByVal Value As User)
            ' The setter replaces the instance outright. GetSoftwareRequestsPage reads the contact
            ' fields from whichever instance is current when it runs, and a RagioneSociale or
            ' Indirizzo left as Nothing makes its Replace calls throw NullReferenceException.
            _CurrentUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Opzioni dell'utente corrente
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CurrentOptions() As Opzioni
        Get
            Return _CurrentOptions
        End Get
        Set(ByVal Value As Opzioni)
            ' Replacing the options changes the number pattern from GetFormatoNumeri and the help
            ' file chosen by Help_Avvia from the next call on; nothing that was built with the old
            ' options is updated here.
            _CurrentOptions = Value
        End Set
    End Property

    ''' <summary>
    ''' File della licenza trial
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileTrial() As String
        Get
            ' Each licence and trial property follows this pattern: a fixed file name in the
            ' current user's local application data folder, with one of two names picked by an
            ' exact, case-sensitive comparison of the product name from Constants. Any product
            ' name other than the compared one gets the second name.
            If Constants.Application.NomeSoftware = "dallenix" Then
                FileTrial = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\waesradem.dll"
            Else
                FileTrial = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\rtademnvflr.dll"
            End If
        End Get
    End Property

    ''' <summary>
    ''' File della licenza trial
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileTrial_Old() As String
        Get
            If Constants.Application.NomeSoftware = "dallenix" Then
                FileTrial_Old = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\wegqcsaddem.dll"
            Else
                FileTrial_Old = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\rdccdemnvflr.dll"
            End If
        End Get
    End Property

    ''' <summary>
    ''' File della licenza trial
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileTrialExtended() As String
        Get
            If Constants.Application.NomeSoftware = "dallenix" Then
                FileTrialExtended = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\csdewaf.dll"
            Else
                FileTrialExtended = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\csdesaf.dll"
            End If
        End Get
    End Property

    ''' <summary>
    ''' File della licenza trial dipendenti
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileTrialDipendenti() As String
        Get
            If Constants.Application.NomeSoftware = "dallenix" Then
                FileTrialDipendenti = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\bpfewf.dll"
            Else
                FileTrialDipendenti = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\bpfehf.dll"
            End If
        End Get
    End Property

    ''' <summary>
    ''' File della licenza trial magazzino
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileTrialMagazzino() As String
        Get
            If Constants.Application.NomeSoftware = "dallenix" Then
                FileTrialMagazzino = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\fpsmewl.dll"
            Else
                FileTrialMagazzino = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\fpfmegd.dll"
            End If
        End Get
    End Property

    ''' <summary>
    ''' File della licenza
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileLicenza() As String
        Get
            ' As with the trial files, only the path is computed; this property neither checks
            ' that the file exists nor reads it.
            If Constants.Application.NomeSoftware = "dallenix" Then
                FileLicenza = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\mytfdwg.dll"
            Else
                FileLicenza = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\mytfdjg.dll"
            End If
        End Get
    End Property

    ''' <summary>
    ''' File della licenza
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileLicenzaExtended() As String
        Get
            If Constants.Application.NomeSoftware = "dallenix" Then
                FileLicenzaExtended = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\rtewsea.dll"
            Else
                FileLicenzaExtended = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\rteksea.dll"
            End If
        End Get
    End Property

    ''' <summary>
    ''' File della licenza dipendenti
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileLicenzaDipendenti() As String
        Get
            If Constants.Application.NomeSoftware = "dallenix" Then
                FileLicenzaDipendenti = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\rtewnar.dll"
            Else
                FileLicenzaDipendenti = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\rtednar.dll"
            End If
        End Get
    End Property

    ''' <summary>
    ''' File della licenza per il magazzino
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileLicenzaMagazzino() As String
        Get
            If Constants.Application.NomeSoftware = "dallenix" Then
                FileLicenzaMagazzino = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\gbswnhilr.dll"
            Else
                FileLicenzaMagazzino = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\gbcwnmilew.dll"
            End If
        End Get
    End Property

    Private _imlStandard As ImageList
    ''' <summary>
    ''' Imposta l'Imagelist di Default per la Toolbar e il Menu
    ''' </summary>
    ''' <remarks></remarks>
    Public Property imlStandard() As ImageList
        Get
            Return _imlStandard
        End Get
        Set(ByVal Value As ImageList)
            _imlStandard = Value
        End Set
    End Property

    Private _imlMenu As ImageList
    ''' <summary>
    ''' Imposta l'Imagelist di Default per il Menu
    ''' </summary>
    ''' <remarks></remarks>
    Public Property imlMenu() As ImageList
        Get
            Return _imlMenu
        End Get
        Set(ByVal Value As ImageList)
            _imlMenu = Value
        End Set
    End Property

    Private _imlCheck As ImageList
    ''' <summary>
    ''' Setta l'ImageList di check per le TreeView
    ''' </summary>
    ''' <remarks></remarks>
    Public Property imlCheck() As ImageList
        Get
            Return _imlCheck
        End Get
        Set(ByVal Value As ImageList)
            _imlCheck = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty dictionary, so a lookup by key fails with KeyNotFoundException rather
    ''' than a null reference until images are added. Assigning the property swaps in the whole
    ''' dictionary, and code that kept the old reference still sees the old contents.
    ''' </summary>
    Private _ToolbarImageList As New Dictionary(Of String, Image)
    ''' <summary>
    ''' Setta l'ImageList Standard per le Toolbar
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ToolbarImageList() As Dictionary(Of String, Image)
        Get
            Return _ToolbarImageList
        End Get
        Set(ByVal Value As Dictionary(Of String, Image))
            _ToolbarImageList = Value
        End Set
    End Property

#End Region

#Region " Collection Globali "

    ''' <summary>
    ''' Every global list starts empty rather than Nothing, so FindMonthName and
    ''' GetDipendenteTipoAssunzioneDescription return an empty string instead of failing when
    ''' RiempiCollectionGlobali has not run yet. That method then replaces each list with the one
    ''' returned by its loader.
    ''' </summary>
    Public GlobalMesi As New List(Of GenericListClass)
    Public GlobalMesi2 As New List(Of GenericListClass)
    Public GlobalOre As New List(Of GenericListClass)
    Public GlobalOre2 As New List(Of GenericListClass)
    Public GlobalIvaEsenzioni As New List(Of GenericListClass)
    Public GlobalPagamentiTipo As New List(Of GenericListClass)
    ''' <summary>
    ''' Keyed by the integer values 0 to 6 of DayOfWeek. GetDayName indexes it directly, so until
    ''' RiempiCollectionGlobali fills it, any lookup throws KeyNotFoundException.
    ''' </summary>
    Public collGiorni As New Dictionary(Of Integer, String)
    Public GlobalMovimentiTipo As New List(Of GenericListClass)
    Public GlobalDipendentiTipoAssunzione As New List(Of GenericListClass)
    Public GlobalPeriodicitaVisite As New List(Of GenericListClass)

#End Region

#Region " Events "

#End Region

#Region " Constructors "

#End Region

#Region " Methods "

    '***** RICHIAMO LA FUNZIONE PER RIEMPIRE LE COLLECTION GLOBALI *****
    Public Sub RiempiCollectionGlobali()

        ' A new dictionary is built on each call rather than the old one being cleared, so calling
        ' again replaces all seven names at once. DescrizioniInLingua must already hold keys 55 to
        ' 61, otherwise its indexer throws before the global lists below are reloaded.
        collGiorni = New Dictionary(Of Integer, String)
        With collGiorni
            ' Keys follow DayOfWeek: Monday is 1 through Saturday 6, and Sunday is 0 but takes the
            ' last description index, 61. So a date falling on a Sunday makes GetDayName return
            ' DescrizioniInLingua(61).
            .Add(1, DescrizioniInLingua(55))
            .Add(2, DescrizioniInLingua(56))
            .Add(3, DescrizioniInLingua(57))
            .Add(4, DescrizioniInLingua(58))
            .Add(5, DescrizioniInLingua(59))
            .Add(6, DescrizioniInLingua(60))
            .Add(0, DescrizioniInLingua(61))
        End With

        ' GlobalCollections receives this instance before any Load call, so every loader runs with
        ' this configuration available; the assignment has to stay ahead of the loads.
        Dim GC As New GlobalCollections
        GC.ConfigurazioniSoftware = Me
        GlobalMesi = GC.LoadMesi()
        ' The second month list and the second hour list come from separate Load calls rather than
        ' from copying the first lists.
        GlobalMesi2 = GC.LoadMesi()
        GlobalOre = GC.LoadOre()
        GlobalOre2 = GC.LoadOre()
        GlobalMovimentiTipo = GC.LoadMovimentiTipo()
        GlobalDipendentiTipoAssunzione = GC.LoadDipendentiTipiAssunzione()
        GlobalPeriodicitaVisite = GC.LoadPeriodicitaVisite()
        GlobalIvaEsenzioni = GC.LoadIvaEsenzioni()
        GlobalPagamentiTipo = GC.LoadPagamentiTipo()

    End Sub

    ''' <summary>
    ''' Ricevendo in ingresso un Mese (da 1 a 12) trova il nome del mese NELLA LINGUA DELL'UTENTE
    ''' </summary>
    ''' <param name="ID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindMonthName(ByVal ID As Integer) As String
        ' A linear scan of GlobalMesi that returns the first item whose ID matches. An ID missing
        ' from the list, such as 13, or a list that is still empty, gives String.Empty.
        For Each UnMese As GenericListClass In GlobalMesi
            If UnMese.ID = ID Then
                Return UnMese.Descrizione
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Ricevendo in ingresso una data trova il nome del giorno NELLA LINGUA DELL'UTENTE
    ''' </summary>
    ''' <param name="DataConsiderata"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDayName(ByVal DataConsiderata As Date) As String
        ' DayOfWeek converts to the integer keys 0 to 6 set in RiempiCollectionGlobali, so a
        ' Wednesday becomes key 3. The dictionary indexer throws KeyNotFoundException if the
        ' collection has not been filled yet.
        Return collGiorni(DataConsiderata.DayOfWeek)
    End Function

    ''' <summary>
    ''' Ricevendo in ingresso un Dipendente Tipo di Assunzione (da 1 a 6) trova il nome NELLA LINGUA DELL'UTENTE
    ''' </summary>
    ''' <param name="ID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDipendenteTipoAssunzioneDescription(ByVal ID As Integer) As String
        ' Same first-match scan as FindMonthName, over GlobalDipendentiTipoAssunzione; an unknown
        ' ID returns String.Empty rather than failing.
        For Each DipTipoAssunzione As GenericListClass In GlobalDipendentiTipoAssunzione
            If DipTipoAssunzione.ID = ID Then
                Return DipTipoAssunzione.Descrizione
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Fornisce il formato per la Numerica del Print Grid dei Documenti
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFormatoNumeri() As String

        ' The helper only builds the run of zeros for the decimal part of the pattern.
        Dim sta As New FunzioniComuni.FormattaStringhe

        Dim Formato As String = String.Empty

        ' The number of decimals follows the VAT rounding option of the current user. A value of 0
        ' gives "#,##0"; a value of 2 gives "#,##0." followed by "00", that is "#,##0.00", which
        ' shows 1234.5 as 1,234.50 under a culture with comma grouping and a decimal point.
        If CurrentOptions.DecimaliArrotondamentoIVA = 0 Then
            Formato = "#,##0"
        Else
            Formato = "#,##0." & sta.String_Repeat("0", CurrentOptions.DecimaliArrotondamentoIVA)
        End If

        Return Formato

    End Function

    ''' <summary>
    ''' Fornisce gli Anni Gestiti
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAnniDefiniti() As List(Of Integer)

        Dim NomeDirectory As String
        Dim IdDir As Integer
        Dim listaAnni As New List(Of Integer)
        ' DirectoryInfo points at the Dati folder; GetDirectories throws
        ' DirectoryNotFoundException if that folder does not exist, and the exception is not
        ' caught here.
        Dim dirInfo As New System.IO.DirectoryInfo(PercorsoFilesDB)
        Dim listaSottodir As System.IO.DirectoryInfo() = dirInfo.GetDirectories

        For Each dirdati As System.IO.DirectoryInfo In listaSottodir
            NomeDirectory = dirdati.Name
            ' Only subfolder names that IsNumeric accepts are kept and converted with CInt, so
            ' folders such as Foto or Loghi are skipped. The list keeps the order GetDirectories
            ' returns, with no sorting here, and an empty list means no subfolder has a numeric
            ' name.
            If IsNumeric(NomeDirectory) Then
                IdDir = CInt(NomeDirectory)
                listaAnni.Add(IdDir)
            End If
        Next

        Return listaAnni

    End Function

    ''' <summary>
    ''' Fornisce la URL da aprire nel Browser per effetuare la richiesta software
    ''' </summary>
    ''' <param name="GestioneLicenza"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSoftwareRequestsPage(ByVal GestioneLicenza As Licenza, ByVal RequestType As RequestTypeEnum) As String

        ' The address is built as a base plus a query string: the user's contact fields come
        ' first, then either fkey=1 or a Prod value chosen by RequestType.
        Dim SoftwareRequestPage As New System.Text.StringBuilder

        SoftwareRequestPage.Append("http://shop.quasavan.com?")
        With CurrentUser
            ' Only ampersands in RagioneSociale and Indirizzo are replaced, with %26, so they do
            ' not split the query string; every other field is appended exactly as stored in
            ' CurrentUser.
            SoftwareRequestPage.Append("Email=" & .Mail)
            SoftwareRequestPage.Append("&RagioneSociale=" & .RagioneSociale.Replace("&", "%26"))
            SoftwareRequestPage.Append("&Indirizzo=" & .Indirizzo.Replace("&", "%26"))
            SoftwareRequestPage.Append("&CAP=" & .CAP)
            SoftwareRequestPage.Append("&Comune=" & .Citta)
            SoftwareRequestPage.Append("&Provincia=" & .Provincia)
            SoftwareRequestPage.Append("&CodiceFiscale=" & .CodiceFiscale)
            SoftwareRequestPage.Append("&PartitaIVA=" & .PartitaIva)
            SoftwareRequestPage.Append("&Nazione=" & .Nazione)
            SoftwareRequestPage.Append("&Telefono=" & .Telefono)
        End With

        ' CompraLicenseBase adds only fkey=1 and no product. Every other type goes through the
        ' Select Case below, and a type not listed there adds nothing after the contact fields.
        If RequestType = RequestTypeEnum.CompraLicenseBase Then
            SoftwareRequestPage.Append("&fkey=1")
        Else
            Select Case RequestType
                Case RequestTypeEnum.AcquistoLicenzaBase
                    SoftwareRequestPage.Append("&Prod=" & Constants.Application.NomeSoftware)
                    ' Only the base-licence purchase uses the licence object: it turns the stored
                    ' installation value of CurrentUser.Trial into a Date through
                    ' ControlStringToData.
                    Dim DataInstallazione As Date = GestioneLicenza.ControlStringToData(CurrentUser.Trial.DataInstallazione, Licenza.TipoDalmenoControl.DataAttivazione)
                    ' The parts are joined with dashes and each part after the year is padded to
                    ' two digits, so a time of 9:05:03 ends the value with 09-05-03. The result is
                    ' year-MM-dd-HH-mm-ss whatever the current culture's date format.
                    SoftwareRequestPage.Append("&DataInstallazione=" & DataInstallazione.Year & "-" & DataInstallazione.Month.ToString.PadLeft(2, "0"c) & "-" & DataInstallazione.Day.ToString.PadLeft(2, "0"c) & _
                                               "-" & DataInstallazione.Hour.ToString.PadLeft(2, "0"c) & "-" & DataInstallazione.Minute.ToString.PadLeft(2, "0"c) & "-" & DataInstallazione.Second.ToString.PadLeft(2, "0"c))
                Case RequestTypeEnum.AcquistoLicenzaPagamenti
                    ' Add-on products reuse the product name with a suffix, here the name followed
                    ' by -pagamenti; the other add-ons and the renewal follow the same pattern.
                    SoftwareRequestPage.Append("&Prod=" & Constants.Application.NomeSoftware & "-pagamenti")
                Case RequestTypeEnum.AcquistoLicenzaDipendenti
                    SoftwareRequestPage.Append("&Prod=" & Constants.Application.NomeSoftware & "-dipendenti")
                Case RequestTypeEnum.AcquistoLicenzaMagazzino
                    SoftwareRequestPage.Append("&Prod=" & Constants.Application.NomeSoftware & "-magazzino")
                Case RequestTypeEnum.RinnovoAssistenza
                    SoftwareRequestPage.Append("&Prod=" & Constants.Application.NomeSoftware & "-rinnovo")
            End Select

        End If

        Return SoftwareRequestPage.ToString

    End Function

    ''' <summary>
    ''' Allinea Classi Vecchie CommonObj.vb o Configurazioni.vb
    ''' </summary>
    ''' <param name="XmlFileName"></param>
    ''' <remarks></remarks>
    Public Sub AllineaClassi(ByVal XmlFileName As String)

        ' Rewrites old XML files in place. Text that contains commonobj in any letter case
        ' triggers the Replace, which changes each CommonObj to Configurazioni, and the file is
        ' then overwritten through a new StreamWriter. Any error, such as a missing or read-only
        ' file, is swallowed, so FastOpenXml carries on with the file as it is.
        Try

            Dim xmlContent As String
            Dim XmlReader As New StreamReader(XmlFileName)
            xmlContent = XmlReader.ReadToEnd
            XmlReader.Close()

            If xmlContent.ToLower.Contains("commonobj") Then
                xmlContent = xmlContent.Replace("CommonObj", "Configurazioni")
                Dim XmlWriter As New StreamWriter(XmlFileName, False)
                XmlWriter.Write(xmlContent)
                XmlWriter.Close()
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Funzione che riempie nuovamente le tabelle previste 
    ''' leggendo da file Xml
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FastOpenXml(ByRef dtTables As List(Of DataTable), ByVal XmlFileName As String)

        ' Loads rows from an XML file into the given tables, matching tables by name, not by their
        ' position in the list. Each child of the root whose name equals a table name, ignoring
        ' case, starts a new row in that table. The child elements of that row whose names are
        ' columns of the table fill it, converted according to the column's type, and everything
        ' else in the file is skipped. Rows are appended to the rows already in the tables.
        Dim NomeCampo As String
        Dim drCurrentRow As DataRow
        Dim TableIndex As Integer
        Dim ValoreCampo As String
        Dim NomeTableClass As String

        ' Unnamed tables get Table1, Table2 and so on, counting only the unnamed ones: for tables
        ' named Clienti, empty and empty, the names become Clienti, Table1 and Table2. The names
        ' matter because rows are matched to tables by TableName below, and the new names stay on
        ' the caller's tables.
        TableIndex = 1
        For Each dtcurrTable As DataTable In dtTables
            ' popolo il nome della tabella in caso in cui non sia definito
            If dtcurrTable.TableName.Length = 0 Then
                dtcurrTable.TableName = "Table" & TableIndex.ToString.Trim
                TableIndex += 1
            End If
        Next

        ' LOG
        GestioneLog.Add(XmlFileName)
        ' The file name is logged and the log saved before the file is touched, so the entry
        ' exists even when the file later turns out to be unreadable.
        GestioneLog.SaveTable()

        ' Allineamento Classi Vecchie CommonObj.vb o Configurazioni.vb
        AllineaClassi(XmlFileName)

        ValoreCampo = String.Empty

        ' verifico se il file Xml è corretto
        Dim XmlFileCorrect As Boolean = True
        ' The file is first parsed completely with XmlDocument, only to test that it is well
        ' formed. If loading throws for any reason, including a missing file, the tables are left
        ' exactly as they were and no exception reaches the caller. AllineaClassi has already run,
        ' so it is the rewritten text that gets tested.
        Dim xmlDoc As XmlDocument
        Try
            xmlDoc = New XmlDocument()
            ' With XmlResolver set to Nothing, external resources referenced by the file are not
            ' resolved during the test load; the reader below gets the same setting.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(XmlFileName)
        Catch ex As Exception
            XmlFileCorrect = False
        End Try

        ' leggo il file Xml se correttamente formato
        If XmlFileCorrect Then
            ' The actual read uses a forward-only XmlTextReader, so the file is opened a second
            ' time. The Finally block closes it even when a conversion throws; such an exception
            ' then reaches the caller, and the rows already read stay in the tables.
            Dim reader As New XmlTextReader(XmlFileName)
            Try
            reader.XmlResolver = Nothing

            Dim blnCreaNuovaRiga As Boolean

            ' MoveToContent places the reader on the root element, so depth 1 below means the
            ' direct children of the root, which are rows, and depth 2 means their fields.
            reader.MoveToContent()
            ' leggo il file Xml
            While reader.Read()

                Select Case reader.NodeType

                    ' Only element starts are handled; text, whitespace and end tags fall through
                    ' the Select Case.
                    Case XmlNodeType.Element

                        ' check corrispondenza nome della Tabella per sapere che stiamo leggendo
                        ' il primo livello che contiene le righe delle tabelle
                        blnCreaNuovaRiga = True

                        ' At depth 1, the first table whose name equals the element name, ignoring
                        ' case, gets a new empty row, and blnCreaNuovaRiga becomes False so that
                        ' the row element itself is not read as a field. If two tables share a
                        ' name, only the first one in the list receives rows, because of Exit For.
                        If reader.Depth = 1 Then

                            '///// PRIMO LIVELLO CON LE TABELLE CONFIGURATE
                            For Each dtcurrTable As DataTable In dtTables
                                If reader.Name.ToLower = dtcurrTable.TableName.ToLower Then ' nome della tabella trovato nella configurazione di collTables
                                    drCurrentRow = dtcurrTable.Rows.Add()
                                    NomeTableClass = dtcurrTable.TableName.ToLower
                                    blnCreaNuovaRiga = False
                                    Exit For
                                End If
                            Next
                            ' An element that names no table still stores its name in
                            ' NomeTableClass. Because that name differs from the current row's
                            ' table name, its child elements are skipped until the next matching
                            ' row element, instead of landing in the previous row.
                            If blnCreaNuovaRiga Then
                                NomeTableClass = reader.Name.ToLower
                            End If
                        End If

                        ' Any element other than a matched row start is a candidate field. Before
                        ' the first matched row, drCurrentRow is still Nothing, and elements whose
                        ' names are not columns of the row's table are passed over without their
                        ' content being read.
                        If blnCreaNuovaRiga Then

                            ' altrimenti è il livello dei campi della riga delle varie tabelle
                            ' quindi analizzo tutti i campi del node se sono corretti e stiamo leggendo 
                            ' una riga valida del file relativa alla tabella corretta
                            ' (così posso gestire il caso di xml aperti dalle vecchie versioni del software e
                            ' anche il caso in cui nello xml ci siano più tabelle dello stesso tipo)
                            If drCurrentRow IsNot Nothing Then
                                ' NomeTableClass is set only at depth 1, so a field is written
                                ' only while the most recent depth-1 element named this row's
                                ' table.
                                If drCurrentRow.Table.TableName.ToLower = NomeTableClass Then
                                    ' imposto il valore nella coda della riga che esce quando reader.Depth riparte da 1
                                    NomeCampo = reader.Name
                                    ' assegno il valore al campo
                                    If drCurrentRow.Table.Columns.Contains(NomeCampo) Then
                                        ' CONTROLLI PER LA TRASFORMAZIONE DATI PER COMPATIBILITA' CON VECCHIE VERSIONI DEI SOFTWARE
                                        Select Case drCurrentRow.Table.Columns(NomeCampo).DataType
                                            Case GetType(System.String)
                                                ' ReadElementContentAsString reads the element's
                                                ' text and moves the reader past its end tag, as do
                                                ' the other ReadElement calls below; an element that
                                                ' contains child elements makes it throw.
                                                drCurrentRow.Item(NomeCampo) = reader.ReadElementContentAsString()

                                            Case GetType(List(Of String))
                                                ' cerco la prima stringa dell string list
                                                Dim NewListString As New List(Of String)
                                                Dim strListStrings As String
                                                ' ReadInnerXml returns raw markup, so escaped
                                                ' characters such as &amp; stay escaped in the
                                                ' stored strings. Each item is the trimmed text
                                                ' between <string> and </string>. For example,
                                                ' "<string> a </string><string>b</string>" gives a
                                                ' and b. The numbers 8 and 9 are the lengths of
                                                ' <string> and </string>, and an empty element gives
                                                ' an empty list.
                                                strListStrings = reader.ReadInnerXml
                                                Do Until strListStrings.Length = 0
                                                    Dim tmp As String = strListStrings.Substring(0, strListStrings.IndexOf("</string>")).Trim
                                                    NewListString.Add(tmp.Substring(tmp.IndexOf("<string>") + 8).Trim)
                                                    strListStrings = strListStrings.Substring(strListStrings.IndexOf("</string>") + 9).Trim
                                                Loop
                                                drCurrentRow.Item(NomeCampo) = NewListString

                                            Case GetType(System.Int32), GetType(System.Int64)
                                                ' ReadElementContentAsInt parses the text as a
                                                ' 32-bit integer, so an Int64 column also accepts
                                                ' only values in that range. Text that is not an
                                                ' integer, including an empty element, makes it
                                                ' throw and ends the load.
                                                drCurrentRow.Item(NomeCampo) = reader.ReadElementContentAsInt

                                            ' Same tag-slicing as for the string list, with <int>
                                            ' and </int> of lengths 5 and 6:
                                            ' "<int>4</int><int>12</int>" gives 4 and 12. Each
                                            ' item goes through Integer.Parse, so a non-numeric
                                            ' item throws and ends the whole load.
                                            Case GetType(List(Of Integer))
                                                ' cerco la prima stringa dell string list
                                                Dim NewListInt As New List(Of Integer)
                                                Dim strListInt As String
                                                strListInt = reader.ReadInnerXml
                                                Do Until strListInt.Length = 0
                                                    Dim tmp As String = strListInt.Substring(0, strListInt.IndexOf("</int>")).Trim
                                                    NewListInt.Add(Integer.Parse(tmp.Substring(tmp.IndexOf("<int>") + 5).Trim))
                                                    strListInt = strListInt.Substring(strListInt.IndexOf("</int>") + 6).Trim
                                                Loop
                                                drCurrentRow.Item(NomeCampo) = NewListInt

                                            Case GetType(System.DateTime), GetType(Date)
                                                ' CDate converts the text by the current culture's
                                                ' rules; text it cannot convert throws
                                                ' InvalidCastException and ends the load.
                                                drCurrentRow.Item(NomeCampo) = CDate(reader.ReadElementContentAsString)

                                            ' Decimal text is split by hand on a comma or, if
                                            ' there is none, on a point, so files written with
                                            ' either separator read the same way. "12,5" gives 12
                                            ' + 5/10 = 12.5 and "2.05" gives 2 + 5/100 = 2.05, the
                                            ' length of the fraction setting the power of ten.
                                            ' Empty text stores 0, and any exception is swallowed,
                                            ' keeping whatever the column already held, including
                                            ' an integer part already assigned.
                                            Case GetType(System.Double), GetType(System.Single)
                                                Dim ValoreDouble As String = String.Empty
                                                Try
                                                    ' ReadElementString(NomeCampo) also checks the
                                                    ' element name, which matches here because NomeCampo
                                                    ' was just taken from reader.Name.
                                                    ValoreDouble = reader.ReadElementString(NomeCampo)
                                                    If ValoreDouble.Trim.Length = 0 Then
                                                        drCurrentRow.Item(NomeCampo) = 0 ' imposto il valore a 0 se non impostato 
                                                    Else
                                                        Dim ValorePrima As String = String.Empty
                                                        Dim ValoreDopo As String = String.Empty
                                                        If ValoreDouble.Contains(",") Then
                                                            ValorePrima = ValoreDouble.Split(","c)(0).Trim
                                                            ValoreDopo = ValoreDouble.Split(","c)(1).Trim
                                                        ElseIf ValoreDouble.Contains(".") Then
                                                            ValorePrima = ValoreDouble.Split("."c)(0)
                                                            ValoreDopo = ValoreDouble.Split("."c)(1)
                                                        ElseIf ValoreDouble.Length > 0 Then
                                                            ValorePrima = ValoreDouble
                                                        End If
                                                        If ValorePrima.Length > 0 Then
                                                            drCurrentRow.Item(NomeCampo) = Double.Parse(ValorePrima)
                                                        Else
                                                            drCurrentRow.Item(NomeCampo) = 0
                                                        End If
                                                        If ValoreDopo.Length > 0 Then
                                                            ' A leading minus on the integer part makes the
                                                            ' fraction subtract: "-1,5" gives -1 - 0.5 = -1.5.
                                                            ' The test is made on the text, so "-0,5" also works
                                                            ' even though Double.Parse("-0") is 0.
                                                            If ValorePrima.StartsWith("-") Then
                                                                drCurrentRow.Item(NomeCampo) = CDbl(drCurrentRow.Item(NomeCampo)) - (Double.Parse(ValoreDopo) / System.Math.Pow(10, ValoreDopo.Length))
                                                            Else
                                                                drCurrentRow.Item(NomeCampo) = CDbl(drCurrentRow.Item(NomeCampo)) + (Double.Parse(ValoreDopo) / System.Math.Pow(10, ValoreDopo.Length))
                                                            End If
                                                        End If
                                                    End If
                                                Catch ex As Exception
                                                    ' NON EFFETTUO ALCUNA AZIONE
                                                End Try

                                            Case GetType(System.Boolean)
                                                ' CBool accepts True or False in any letter case, so
                                                ' the lowercase true and false of XML convert;
                                                ' numeric text converts with 0 as False, and any
                                                ' other text throws.
                                                drCurrentRow.Item(NomeCampo) = CBool(reader.ReadElementContentAsString)

                                            ' Columns of every other type receive the raw inner
                                            ' markup of the element; GetClassValues fills the
                                            ' column only for the list types it recognises, and
                                            ' empty markup leaves the column untouched.
                                            Case Else
                                                ' legge le classi configurate in precedenza (solo il primo livello della classe)
                                                ValoreCampo = reader.ReadInnerXml
                                                ' aggiungo l'eventuale valore del campo della classe
                                                If ValoreCampo.Length > 0 Then
                                                    ' effettuo la conversione delle classi
                                                    GetClassValues(drCurrentRow, NomeCampo, ValoreCampo)
                                                End If
                                        End Select
                                    End If

                                End If
                            End If

                        End If

                End Select

            End While
            Finally
                ' Closing here covers both the normal end of the file and an exception from any
                ' conversion above.
                reader.Close()
            End Try

        End If


    End Sub

    ''' <summary>
    ''' Converte e assegna le classi caricate da xml 
    ''' </summary>
    ''' <param name="TableRow"></param>
    ''' <param name="fieldName"></param>
    ''' <param name="strValues"></param>
    ''' <remarks></remarks>
    Private Sub GetClassValues(ByVal TableRow As DataRow, _
                               ByVal fieldName As String, _
                               ByVal strValues As String)

        Dim nuovoValore As Object
        Dim TipoLista As Type
        Dim TipoOggetto As Type

        TipoLista = TableRow.Table.Columns(fieldName).DataType ' TIPO OGGETTO DA CARICARE 
        ' A new, empty instance of the column's own type is created through its parameterless
        ' constructor and filled below; it replaces the column value only when the type is one of
        ' the recognised lists.
        nuovoValore = Activator.CreateInstance(TipoLista) ' OGGETTO DA CARICARE 


        '/// BLOCCO PER VECCHIE COMPATIBILITA' CON XML PRECEDENTI ALLA VER 3000
        TipoOggetto = Nothing
        ' Only these six list types are converted. For any other column type TipoOggetto stays
        ' Nothing, nothing is parsed, and the column keeps its previous value.
        If TipoLista Is GetType(List(Of DocumentoImportoClass)) Then
            TipoOggetto = GetType(DocumentoImportoClass)
        ElseIf TipoLista Is GetType(List(Of FatturaMaterialeClass)) Then
            TipoOggetto = GetType(FatturaMaterialeClass)
        ElseIf TipoLista Is GetType(List(Of AllegatoClass)) Then
            TipoOggetto = GetType(AllegatoClass)
        ElseIf TipoLista Is GetType(List(Of AccontoClienteClass)) Then
            TipoOggetto = GetType(AccontoClienteClass)
        ElseIf TipoLista Is GetType(List(Of DocumentoRiferimentoClass)) Then
            TipoOggetto = GetType(DocumentoRiferimentoClass)
        ElseIf TipoLista Is GetType(List(Of EmailSend)) Then
            TipoOggetto = GetType(EmailSend)
        End If

        ' FINE COMPATIBILITA'

        If TipoOggetto IsNot Nothing Then
            ' Item tags are matched on the lower-cased type name, so <AllegatoClass> and
            ' <allegatoclass> both count as the opening of an item.
            Dim NomeOggetto As String = TipoOggetto.Name.ToLower

            ' Each pass cuts out the text between the first opening item tag and the first closing
            ' item tag, then drops everything up to the end of that closing tag. The offsets are
            ' the name length plus 2 for < and >, and plus 3 for </ and >. With a 13-character
            ' name, the content starts 15 characters after the position of the opening tag, and
            ' the remaining text starts 16 characters after the position of the closing tag.
            While strValues.Length > 0
                Dim IndexLow As Integer = strValues.ToLower.IndexOf("<" & NomeOggetto & ">")
                Dim IndexHigh As Integer = strValues.ToLower.IndexOf("</" & NomeOggetto & ">")
                ' When no opening tag remains, the leftover text is discarded and the loop ends;
                ' any text before the first opening tag is skipped as well.
                If IndexLow > -1 Then
                    Dim strValuesCurr As String = strValues.Substring(IndexLow + NomeOggetto.Length + 2, IndexHigh - IndexLow - NomeOggetto.Length - 2).Trim
                    ' Each item is a fresh instance from the parameterless constructor, so a
                    ' property with no tag in the item keeps the value that constructor gives it.
                    Dim NuovoOggettoDaAggiungere As Object = Activator.CreateInstance(TipoOggetto)
                    Dim prop As System.Reflection.PropertyInfo
                    ' Every public property of the item type is looked up by its lower-cased name
                    ' inside the item text, and only the first occurrence of that tag is used.
                    For Each prop In TipoOggetto.GetProperties
                        Dim IndexLowProp As Integer = strValuesCurr.ToLower.IndexOf("<" & prop.Name.ToString.ToLower & ">")
                        Dim IndexHighProp As Integer = strValuesCurr.ToLower.IndexOf("</" & prop.Name.ToString.ToLower & ">")
                        If IndexLowProp > -1 Then
                            ' Same offset rule as for items: the value starts at the name length
                            ' plus 2 after the opening tag and ends at the closing tag, and is
                            ' then trimmed, so "<importo> 10 </importo>" yields "10".
                            Dim valoreCampo As String = strValuesCurr.Substring(IndexLowProp + prop.Name.Length + 2, IndexHighProp - IndexLowProp - prop.Name.Length - 2).Trim
                            ' controllo sia un campo diverso dell'oggetto
                            If prop.PropertyType Is GetType(System.Double) OrElse prop.PropertyType Is GetType(System.Single) Then
                                ' Same comma-or-dot split as in FastOpenXml, and a leading minus
                                ' subtracts the fraction: "-3,25" gives -3 - 0.25 = -3.25 and
                                ' "-0,5" gives -0.5. Errors are swallowed, and the property keeps
                                ' its default.
                                Try
                                    If valoreCampo.Trim.Length = 0 Then
                                        prop.SetValue(NuovoOggettoDaAggiungere, 0, Nothing) ' imposto il valore a 0 se non impostato
                                    Else
                                        Dim ValorePrima As String = String.Empty
                                        Dim ValoreDopo As String = String.Empty
                                        If valoreCampo.Contains(",") Then
                                            ValorePrima = valoreCampo.Split(","c)(0).Trim
                                            ValoreDopo = valoreCampo.Split(","c)(1).Trim
                                        ElseIf valoreCampo.Contains(".") Then
                                            ValorePrima = valoreCampo.Split("."c)(0)
                                            ValoreDopo = valoreCampo.Split("."c)(1)
                                        Else
                                            If valoreCampo.Length > 0 Then
                                                ValorePrima = valoreCampo
                                            End If
                                        End If
                                        Dim NewValoreCampo As Double = 0
                                        If ValorePrima.Length > 0 Then
                                            NewValoreCampo = Double.Parse(ValorePrima)
                                        End If
                                        If ValoreDopo.Length > 0 Then
                                            If Not ValorePrima.StartsWith("-") Then
                                                NewValoreCampo += (Double.Parse(ValoreDopo) / System.Math.Pow(10, ValoreDopo.Length))
                                            Else
                                                NewValoreCampo -= (Double.Parse(ValoreDopo) / System.Math.Pow(10, ValoreDopo.Length))
                                            End If
                                        End If
                                        prop.SetValue(NuovoOggettoDaAggiungere, NewValoreCampo, Nothing)
                                    End If
                                Catch ex As Exception
                                    ' NON EFFETTUO ALCUNA AZIONE
                                End Try
                            ElseIf TipoOggetto Is GetType(EmailSend) AndAlso prop.PropertyType.Name.ToLower <> "string" Then
                                ' For EmailSend, every property that is not a string receives the
                                ' ASCII bytes of the text, with characters outside ASCII turned
                                ' into question marks. Convert.ChangeType accepts a byte array
                                ' only when the property is itself a Byte array; any other type
                                ' makes it throw.
                                prop.SetValue(NuovoOggettoDaAggiungere, Convert.ChangeType(System.Text.Encoding.ASCII.GetBytes(valoreCampo), prop.PropertyType), Nothing)
                            Else
                                ' Other properties go through Convert.ChangeType from the string,
                                ' using the current culture. A failed conversion is not caught
                                ' here and reaches the caller of FastOpenXml, once the reader
                                ' there has been closed.
                                prop.SetValue(NuovoOggettoDaAggiungere, Convert.ChangeType(valoreCampo, prop.PropertyType), Nothing)
                            End If
                        End If
                    Next
                    ' nuovoValore is typed Object, so Add is resolved late-bound on the list
                    ' created above, and items are appended in the order they appear in the file.
                    nuovoValore.Add(Convert.ChangeType(NuovoOggettoDaAggiungere, TipoOggetto))
                    strValues = strValues.Substring(IndexHigh + NomeOggetto.Length + 3).Trim
                Else
                    strValues = String.Empty
                End If
            End While
            ' assegno alla riga attuale il valore della classe xml convertita
            TableRow.Item(fieldName) = nuovoValore
        End If

    End Sub

    ''' <summary>
    ''' Inizializzazione Standard degli oggetti caricati su Form Padre 
    ''' Ricerca ricorsiva e completa su Tutti gli oggetti della Form
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <remarks></remarks>
    Public Sub DefinizioneObjStd(ByVal obj As Object, Optional ByVal TipoOggetto As String = "")

        ' Applies fixed window settings to a WorkbookDesigner or to a form; any other object is
        ' ignored. The WorkbookDesigner test comes first, so such a window gets its own settings
        ' even if it would also pass the Form test.
        If TypeOf obj Is SpreadsheetGear.Windows.Forms.WorkbookDesigner Then

            ' The title combines the product name and version from the global MyObjDefinition
            ' rather than from this instance's Constants. The border is fixed, yet the maximize
            ' and minimize boxes are enabled and the window opens maximized.
            Dim MyWorkBookDesigner As SpreadsheetGear.Windows.Forms.WorkbookDesigner = CType(obj, SpreadsheetGear.Windows.Forms.WorkbookDesigner)

            ' setto alcuni cicli di default x ogni form

            ' titolo form
            MyWorkBookDesigner.Text = "Excel Export (" & MyObjDefinition.Constants.Application.NomeSoftware _
                & " " & MyObjDefinition.Constants.Application.Versione & ")"
            ' font generale
            MyWorkBookDesigner.Font = MyObjDefinition.FontStd.Form
            ' tolgo il bottone maximize e non permetto il ridimensionamento della form
            MyWorkBookDesigner.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            ' tolgo l'immagine nell'alto a destra del quadrato
            MyWorkBookDesigner.ShowIcon = False
            ' abilito i bottoni di maximize e minimize
            MyWorkBookDesigner.MaximizeBox = True
            MyWorkBookDesigner.MinimizeBox = True
            ' imposto una immagine di sfondo con trasparenza
            MyWorkBookDesigner.BackgroundImageLayout = ImageLayout.Stretch
            ' apro la finestra massimizzata
            MyWorkBookDesigner.WindowState = FormWindowState.Maximized

            MyWorkBookDesigner = Nothing

        ElseIf TypeOf obj Is Form Then

            ' The cast is to MyForm, so a form of any other class that reaches this branch throws
            ' InvalidCastException.
            Dim MyForm As MyForm = CType(obj, MyForm)

            ' setto alcuni cicli di default x ogni form
            ' tolgo il bottone maximize e non permetto il ridimensionamento della form
            MyForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            ' tolgo l'immagine nell'alto a destra del quadrato
            MyForm.ShowIcon = False
            ' disabilito il bottone maximize
            MyForm.MaximizeBox = False
            ' abilito il bottone minimize
            MyForm.MinimizeBox = True
            ' setto il word action on keydown permettendo sempre l'ESC o l'enter
            MyForm.KeyPreview = True
            ' imposto una immagine di sfondo con trasparenza
            MyForm.BackgroundImageLayout = ImageLayout.Stretch

        End If

    End Sub

    ''' <summary>
    ''' Avvia le Help Html Help
    ''' </summary>
    ''' <param name="strTopic"></param>
    ''' <remarks></remarks>
    Public Sub Help_Avvia(Optional ByVal strTopic As String = "")
        ' HelpFilename starts as the Italian file, and only the exact, case-sensitive value
        ' ENGLISH selects Help_en.chm, so any other value of LinguaUtente opens the Italian help.
        ' The file is looked for in the main directory through PercorsoFilesXML, and strTopic is
        ' passed as the keyword for the index.
        Dim HelpFilename As String
        HelpFilename = "Help.chm"
        Select Case CurrentOptions.LinguaUtente
            Case "ITALIANO"
                HelpFilename = "Help.chm"
            Case "ENGLISH"
                HelpFilename = "Help_en.chm"
        End Select
        Help.ShowHelp(Nothing, PercorsoFilesXML & HelpFilename, HelpNavigator.KeywordIndex, strTopic)

    End Sub

    ''' <summary>
    ''' Posizionamento e Configurazione standard oggetti
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ConfigurazioneStandardOggetti(ByVal ActiveForm As Form, Optional ByVal RigaDB As Object = Nothing)

        '///// GESTIONE STANDARD POSIZIONAMENTO OGGETTI
        '/////////////////////////////////////////////

        ' definizione della collection che servirà per subito dopo l'assegazione
        ' standard delle loro coordinate
        Const NumRows As Integer = 40
        ' VB array bounds are inclusive, so these arrays have 41 row slots and 11 column slots.
        ' PositioningCollections stores position n at index n - 1, so rows 1 to 41 and columns 1
        ' to 11 fit, and a larger number throws IndexOutOfRangeException.
        Const NumColumns As Integer = 10
        Dim collControlsPosRiga(NumRows) As List(Of Control)
        Dim collControlsPosColonna(NumColumns) As List(Of Control)

        ' Only the form's direct controls are collected here. Containers lay out their own
        ' children through ConfigurazioneStandardOggettiChild before the row pass below measures
        ' them, so the final size of each container is known when its row height is computed.
        ' Controls whose types are not listed are neither positioned nor configured.
        For Each Obj As Control In ActiveForm.Controls

            If TypeOf Obj Is MyLabel Then
                Dim MyObjMyLabel As MyLabel = CType(Obj, MyLabel)
                PositioningCollections(Obj, MyObjMyLabel.PosizioneRiga, MyObjMyLabel.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyObjMyLabel = Nothing
                ' Every branch registers the control by its grid position and then configures it.
                ' Configuration can change a label's text and size, and the row and column passes
                ' run only after the loop, so they measure the configured sizes.
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyLinkLabel Then
                Dim MyObjMyLinkLabel As MyLinkLabel = CType(Obj, MyLinkLabel)
                PositioningCollections(Obj, MyObjMyLinkLabel.PosizioneRiga, MyObjMyLinkLabel.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyObjMyLinkLabel = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyLink_NoData Then
                Dim MyObjMyLabelNoData As MyLink_NoData = CType(Obj, MyLink_NoData)
                PositioningCollections(Obj, MyObjMyLabelNoData.PosizioneRiga, MyObjMyLabelNoData.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyObjMyLabelNoData = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyTextBox Then
                Dim MyObjMyTextBox As MyTextBox = CType(Obj, MyTextBox)
                PositioningCollections(Obj, MyObjMyTextBox.PosizioneRiga, MyObjMyTextBox.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyObjMyTextBox = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyTextEditor Then
                Dim MyObjMyTextEditor As MyTextEditor = CType(Obj, MyTextEditor)
                PositioningCollections(Obj, MyObjMyTextEditor.PosizioneRiga, MyObjMyTextEditor.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyObjMyTextEditor = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyNumericBox Then
                Dim MyObjMyTextBoxNum As MyNumericBox = CType(Obj, MyNumericBox)
                PositioningCollections(Obj, MyObjMyTextBoxNum.PosizioneRiga, MyObjMyTextBoxNum.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyObjMyTextBoxNum = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyComboBox Then

                Dim MyObjMyComboBox As MyComboBox = CType(Obj, MyComboBox)
                PositioningCollections(Obj, MyObjMyComboBox.PosizioneRiga, MyObjMyComboBox.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyObjMyComboBox = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyTreeViewCheck Then

                Dim MyObjMyTreeViewCheck As MyTreeViewCheck = CType(Obj, MyTreeViewCheck)
                PositioningCollections(Obj, MyObjMyTreeViewCheck.PosizioneRiga, MyObjMyTreeViewCheck.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyObjMyTreeViewCheck = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyDateBox Then

                Dim MyDateBox As MyDateBox = CType(Obj, MyDateBox)
                PositioningCollections(Obj, MyDateBox.PosizioneRiga, MyDateBox.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyDateBox = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyCheckBox Then

                Dim MyCheckBox As MyCheckBox = CType(Obj, MyCheckBox)
                PositioningCollections(Obj, MyCheckBox.PosizioneRiga, MyCheckBox.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyCheckBox = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyDataGrid Then

                Dim MyDataGrid As MyDataGrid = CType(Obj, MyDataGrid)
                PositioningCollections(Obj, MyDataGrid.PosizioneRiga, MyDataGrid.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyDataGrid = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyRadioButton Then

                Dim MyRadioButton As MyRadioButton = CType(Obj, MyRadioButton)
                PositioningCollections(Obj, MyRadioButton.PosizioneRiga, MyRadioButton.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyRadioButton = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyButton Then

                Dim MyObjMyButton As MyButton = CType(Obj, MyButton)
                PositioningCollections(Obj, MyObjMyButton.PosizioneRiga, MyObjMyButton.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyObjMyButton = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyButtonNew Then

                Dim MyObjMyButtonNew As MyButtonNew = CType(Obj, MyButtonNew)
                PositioningCollections(Obj, MyObjMyButtonNew.PosizioneRiga, MyObjMyButtonNew.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyObjMyButtonNew = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyButtonColor Then

                Dim MyObjMyButtonColor As MyButtonColor = CType(Obj, MyButtonColor)
                PositioningCollections(Obj, MyObjMyButtonColor.PosizioneRiga, MyObjMyButtonColor.PosizioneColonna, collControlsPosRiga, collControlsPosColonna)
                MyObjMyButtonColor = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyMenu Then

                ' Menus and toolbars have no grid position: they are only translated and sized.
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyToolBar Then

                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyMonthCalendar Then

                Dim MyObjMyMonthCalendar As MyMonthCalendar = CType(Obj, MyMonthCalendar)
                ' MyMonthCalendar, MyPanel and MyTabControl are registered with column 0, so they
                ' take part only in the row pass and keep the Left they already have; for MyPanel
                ' that Left is set in ConfigurazioneStandardSingleObj.
                PositioningCollections(Obj, MyObjMyMonthCalendar.PosizioneRiga, 0, collControlsPosRiga, collControlsPosColonna)
                MyObjMyMonthCalendar = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyPanel Then

                Dim MyPanel As MyPanel = CType(Obj, MyPanel)
                With MyPanel
                    PositioningCollections(Obj, .PosizioneRiga, 0, collControlsPosRiga, collControlsPosColonna)
                End With
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)
                ' The panel's children are laid out inside it first, which can enlarge the panel,
                ' and only then is the panel's row height measured in the row pass below.
                ConfigurazioneStandardOggettiChild(ActiveForm, MyPanel, RigaDB)

            ElseIf TypeOf Obj Is MyTabControl Then

                Dim MyTabControl As MyTabControl = CType(Obj, MyTabControl)
                With MyTabControl
                    PositioningCollections(Obj, .PosizioneRiga, 0, collControlsPosRiga, collControlsPosColonna)
                End With
                MyTabControl = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)
                ' per ogni TabPage richiamo la sub che configura gli oggetti standard dentro la pagina
                ' devo settare l'height ed il width del panel uguale a quello della pagina stessa
                Dim ChildTabHeight As Integer = 0
                Dim ChildTabWidth As Integer = 0
                ' Each tab page is laid out as a child container, then the tab control takes the
                ' largest page height and width found. Its own previous size is overwritten by
                ' these values, whether it was larger or smaller.
                For Each ChildControl As Control In CType(Obj, MyTabControl).Controls
                    ConfigurazioneStandardOggettiChild(ActiveForm, ChildControl, RigaDB)
                    ChildTabHeight = Math.Max(ChildTabHeight, ChildControl.Height)
                    ChildTabWidth = Math.Max(ChildTabWidth, ChildControl.Width)
                Next
                CType(Obj, MyTabControl).Height = ChildTabHeight
                CType(Obj, MyTabControl).Width = ChildTabWidth

            End If

        Next

        '///// Definitiva posizione standard degli oggetti in sequenza
        '/////////////////////////////////////////////////////////////
        ' Valore iniziale Posizione Controls
        Dim PosTop As Integer = CInt(My.Computer.Screen.Bounds.Height * 0.07)
        ' Recupera la Posizione Max dell'oggetto di ogni riga
        Dim PosLeftRiga As Integer = 0
        ' The first row starts at 7% of the screen height, 76 pixels on a 1080-pixel screen. The
        ' gap between rows is 1% of the screen height, 11 pixels at 1080, and shrinks as more rows
        ' exist. The tests look at slots 25, 20, 15 and 10, that is rows 26, 21, 16 and 11, and
        ' give 4, 5, 6 and 9 pixels at 1080.
        Dim SpaceTopCtr As Integer = CInt(My.Computer.Screen.Bounds.Height * 0.01)
        If collControlsPosRiga(25) IsNot Nothing Then ' Da 26 in su
            SpaceTopCtr = CInt(My.Computer.Screen.Bounds.Height * 0.004)
        ElseIf collControlsPosRiga(20) IsNot Nothing Then ' Da 21 a 25
            SpaceTopCtr = CInt(My.Computer.Screen.Bounds.Height * 0.005)
        ElseIf collControlsPosRiga(15) IsNot Nothing Then ' Da 16 a 20
            SpaceTopCtr = CInt(My.Computer.Screen.Bounds.Height * 0.006)
        ElseIf collControlsPosRiga(10) IsNot Nothing Then ' Da 11 a 15
            SpaceTopCtr = CInt(My.Computer.Screen.Bounds.Height * 0.008)
        End If

        ' Spostamento Top dell'oggetto di ogni riga
        For Each Lista As List(Of Control) In collControlsPosRiga
            ' Rows must be numbered without gaps from 1: the pass stops at the first empty slot,
            ' so if no control claims row 3, the controls in row 4 and later are not moved.
            If Lista Is Nothing Then
                Exit For
            End If
            For Each Oggetto As Control In Lista
                With Oggetto
                    ' PosLeftRiga holds the row height here: the tallest control plus an extra set
                    ' by the control that last raised the maximum. A grid adds 1.5 gaps, a panel
                    ' 0.8, a NOBORDER panel 0.4, a NOBORDER-SPACEMIN panel takes away 0.2, and a
                    ' date box adds one gap. A later control takes over only if its height beats
                    ' the current value, extra included.
                    If .Height > PosLeftRiga Then
                        PosLeftRiga = .Height
                        ' differenza tra Altezza Oggetti nella riga
                        If TypeOf Oggetto Is MyDataGrid Then
                            PosLeftRiga += CInt(SpaceTopCtr * 1.5)
                        ElseIf TypeOf Oggetto Is MyPanel Then
                            ' A panel that raises the row height must have a Tag here, since
                            ' Tag.ToString on Nothing throws; this form-level pass gives untagged
                            ' panels no default Tag.
                            If CType(Oggetto, MyPanel).Tag.ToString = "NOBORDER-SPACEMIN" Then
                                PosLeftRiga -= CInt(SpaceTopCtr * 0.2)
                            ElseIf CType(Oggetto, MyPanel).Tag.ToString = "NOBORDER" Then
                                PosLeftRiga += CInt(SpaceTopCtr * 0.4)
                            Else
                                PosLeftRiga += CInt(SpaceTopCtr * 0.8)
                            End If
                        ElseIf TypeOf Oggetto Is MyDateBox Then
                            PosLeftRiga += SpaceTopCtr
                        End If
                    End If
                End With
            Next
            ' assegnamento PosLeft standard di ogni riga
            For Each Oggetto As Control In Lista
                With Oggetto
                    ' Controls are centred vertically in the row band: with PosTop 76, a row
                    ' height of 30 and a control 20 pixels high, Top becomes 76 + (30 - 20) / 2 =
                    ' 81.
                    .Top = CInt(PosTop + (PosLeftRiga - .Height) / 2)
                End With
                ' A panel with a caption is raised by 1% of the screen height from its centred
                ' position, about 11 pixels on a 1080-pixel screen.
                If TypeOf Oggetto Is MyPanel AndAlso Oggetto.Text.Length > 0 Then
                    Oggetto.Top -= CInt(My.Computer.Screen.Bounds.Height * 0.01)
                End If
            Next
            ' aggiungo PosLeft alla Posizione Top di Partenza
            PosTop += CInt(PosLeftRiga + SpaceTopCtr / 2)
            ' At this point PosTop has already moved past the row: a height of 30 and a gap of 11
            ' give 76 + CInt(35.5) = 112, since CInt rounds halves to the even number. The height
            ' is then reset so the next row is measured from zero.
            PosLeftRiga = 0
        Next


        '///// Definitiva posizione standard degli oggetti in sequenza Left
        '/////////////////////////////////////////////////////////////
        ' Valore iniziale Posizione Controls
        Dim PosLeftStartColonna As Integer = CInt(My.Computer.Screen.Bounds.Width * 0.01)
        ' Columns start at 1% of the screen width, 19 pixels at 1920, and each next column starts
        ' after the widest non-grid control of the previous column plus a gap of 2% of the width.
        ' A widest control of 120 pixels puts the next column at 19 + 120 + 38 = 177.
        Dim PosLeftColonna As Integer = 0
        ' Recupera la Posizione Max dell'oggetto di ogni Colonna
        For Each Lista As List(Of Control) In collControlsPosColonna
            If Lista Is Nothing Then
                Exit For
            End If
            For Each Oggetto As Control In Lista
                With Oggetto
                    ' Every control in a column gets the same Left, so a column is left-aligned.
                    ' Grids are placed but left out of the width, so a wide grid does not push
                    ' later columns to the right. Column numbers must also run without gaps from
                    ' 1, since this loop also stops at the first empty slot.
                    .Left = PosLeftStartColonna
                    ' differenza tra Larghezza Oggetti nella Colonna
                    If Not (TypeOf Oggetto Is MyDataGrid) AndAlso .Width > PosLeftColonna Then
                        PosLeftColonna = .Width
                    End If
                End With
            Next
            ' aggiungo spaziatura standard Left
            PosLeftStartColonna += PosLeftColonna + CInt(My.Computer.Screen.Bounds.Width * 0.02)
            PosLeftColonna = 0
        Next


    End Sub

    ''' <summary>
    ''' Posizionamento e Configurazione standard oggetti
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ConfigurazioneStandardOggettiChild(ByVal ActiveForm As Form, ByVal objControl As Control, Optional ByVal RigaDB As Object = Nothing)

        '///// GESTIONE STANDARD POSIZIONAMENTO OGGETTI
        '/////////////////////////////////////////////

        ' definizione della collection che servirà per subito dopo l'assegazione
        ' standard delle loro coordinate
        Const NumRowsChild As Integer = 30
        ' Inside a container, the row array has 31 slots and the column array 11; a position
        ' beyond them throws IndexOutOfRangeException in PositioningCollections.
        Const NumColumnsChild As Integer = 10
        Dim collControlsPosRigaChild(NumRowsChild) As List(Of Control)
        Dim collControlsPosColonnaChild(NumColumnsChild) As List(Of Control)
        ' Starts as a new empty Control. Only a MyPanel or a SuperTabControlPanel replaces it, so
        ' for any other control the loop below has nothing to walk, and only the final size
        ' adjustments apply.
        Dim objPanelTabControl As Control = New Control

        If TypeOf objControl Is MyPanel Then
            objPanelTabControl = CType(objControl, MyPanel)
        ElseIf TypeOf objControl Is SuperTabControlPanel Then
            objPanelTabControl = CType(objControl, SuperTabControlPanel)
        End If

        ' Same dispatch as the form-level method, without menus, toolbars or calendars. Nested
        ' panels and tab containers recurse, so a whole tree of panels is laid out from the
        ' innermost level outwards, each container sized before its parent measures it.
        For Each Obj As Control In objPanelTabControl.Controls

            If TypeOf Obj Is MyLabel Then

                Dim MyObjMyLabel As MyLabel = CType(Obj, MyLabel)
                PositioningCollections(Obj, MyObjMyLabel.PosizioneRiga, MyObjMyLabel.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyLabel = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyLinkLabel Then

                Dim MyObjMyLinkLabel As MyLinkLabel = CType(Obj, MyLinkLabel)
                PositioningCollections(Obj, MyObjMyLinkLabel.PosizioneRiga, MyObjMyLinkLabel.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyLinkLabel = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyLink_NoData Then

                Dim MyObjMyLabelNoData As MyLink_NoData = CType(Obj, MyLink_NoData)
                PositioningCollections(Obj, MyObjMyLabelNoData.PosizioneRiga, MyObjMyLabelNoData.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyLabelNoData = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyTextBox Then

                Dim MyObjMyTextBox As MyTextBox = CType(Obj, MyTextBox)
                PositioningCollections(Obj, MyObjMyTextBox.PosizioneRiga, MyObjMyTextBox.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyTextBox = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyTextEditor Then

                Dim MyObjMyTextEditor As MyTextEditor = CType(Obj, MyTextEditor)
                PositioningCollections(Obj, MyObjMyTextEditor.PosizioneRiga, MyObjMyTextEditor.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyTextEditor = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyNumericBox Then

                Dim MyObjMyTextBoxNum As MyNumericBox = CType(Obj, MyNumericBox)
                PositioningCollections(Obj, MyObjMyTextBoxNum.PosizioneRiga, MyObjMyTextBoxNum.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyTextBoxNum = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyComboBox Then

                Dim MyObjMyComboBox As MyComboBox = CType(Obj, MyComboBox)
                PositioningCollections(Obj, MyObjMyComboBox.PosizioneRiga, MyObjMyComboBox.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyComboBox = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyTreeViewCheck Then

                Dim MyObjMyTreeViewCheck As MyTreeViewCheck = CType(Obj, MyTreeViewCheck)
                PositioningCollections(Obj, MyObjMyTreeViewCheck.PosizioneRiga, MyObjMyTreeViewCheck.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyTreeViewCheck = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyDateBox Then

                Dim MyObjMyDateBoxBox As MyDateBox = CType(Obj, MyDateBox)
                PositioningCollections(Obj, MyObjMyDateBoxBox.PosizioneRiga, MyObjMyDateBoxBox.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyDateBoxBox = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyCheckBox Then

                Dim MyObjMyCheckBox As MyCheckBox = CType(Obj, MyCheckBox)
                PositioningCollections(Obj, MyObjMyCheckBox.PosizioneRiga, MyObjMyCheckBox.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyCheckBox = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyRadioButton Then

                Dim MyObjMyRadioButton As MyRadioButton = CType(Obj, MyRadioButton)
                PositioningCollections(Obj, MyObjMyRadioButton.PosizioneRiga, MyObjMyRadioButton.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyRadioButton = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyButton Then

                Dim MyObjMyButton As MyButton = CType(Obj, MyButton)
                PositioningCollections(Obj, MyObjMyButton.PosizioneRiga, MyObjMyButton.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyButton = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyButtonNew Then

                Dim MyObjMyButtonNew As MyButtonNew = CType(Obj, MyButtonNew)
                PositioningCollections(Obj, MyObjMyButtonNew.PosizioneRiga, MyObjMyButtonNew.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyButtonNew = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyButtonColor Then

                Dim MyObjMyButtonColor As MyButtonColor = CType(Obj, MyButtonColor)
                PositioningCollections(Obj, MyObjMyButtonColor.PosizioneRiga, MyObjMyButtonColor.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyObjMyButtonColor = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyDataGrid Then

                Dim MyDataGrid As MyDataGrid = CType(Obj, MyDataGrid)
                PositioningCollections(Obj, MyDataGrid.PosizioneRiga, MyDataGrid.PosizioneColonna, collControlsPosRigaChild, collControlsPosColonnaChild)
                MyDataGrid = Nothing
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)

            ElseIf TypeOf Obj Is MyPanel Then

                Dim MyPanel As MyPanel = CType(Obj, MyPanel)
                With MyPanel
                    ' A borderless panel with no Tag is tagged NOBORDER; a Tag that is already set
                    ' is left alone.
                    If .BorderStyle = Windows.Forms.BorderStyle.None AndAlso .Tag Is Nothing Then
                        .Tag = "NOBORDER"
                    End If
                    PositioningCollections(Obj, .PosizioneRiga, 0, collControlsPosRigaChild, collControlsPosColonnaChild)
                End With
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)
                ConfigurazioneStandardOggettiChild(ActiveForm, MyPanel, RigaDB)

            ElseIf TypeOf Obj Is MyTabControl OrElse TypeOf Obj Is DevComponents.DotNetBar.SuperTabControlPanel Then

                ' TryCast lets a SuperTabControlPanel through without a grid position: only a
                ' MyTabControl joins a row, and both kinds are then configured and recursed into.
                Dim MyTabControl As MyTabControl = TryCast(Obj, MyTabControl)
                If MyTabControl IsNot Nothing Then
                    PositioningCollections(Obj, MyTabControl.PosizioneRiga, 0, collControlsPosRigaChild, collControlsPosColonnaChild)
                End If
                ConfigurazioneStandardSingleObj(ActiveForm, Obj, RigaDB)
                ConfigurazioneStandardOggettiChild(ActiveForm, Obj, RigaDB)

            End If



        Next

        '///// Definitiva posizione standard degli oggetti in sequenza
        '/////////////////////////////////////////////////////////////
        ' Valore iniziale Posizione Controls
        Dim MaxLeftPanel As Integer = 0
        Dim MaxTopPanel As Integer = 0
        ' Inside a container, rows start at 0.5% of the screen height and the gap between rows is
        ' a fixed 0.8%, whatever the number of rows.
        Dim PosTop As Integer = CInt(My.Computer.Screen.Bounds.Height * 0.005)
        ' Recupera la Posizione Max dell'oggetto di ogni riga
        Dim PosLeftRiga As Integer = 0

        ' Controllo se ha un Title (altezza minima della prima riga)
        If TypeOf objControl Is MyPanel AndAlso objControl.Text.Length > 0 Then
            ' On a 1080-pixel screen this starting height is CInt(21.6) = 22 pixels. A taller
            ' control in the first row replaces it, and rows after the first start from zero.
            PosLeftRiga = CInt(My.Computer.Screen.Bounds.Height * 0.02)
        End If

        ' Spostamento Top dell'oggetto di ogni riga
        For Each Lista As List(Of Control) In collControlsPosRigaChild
            If Lista Is Nothing Then
                Exit For
            End If
            For Each Oggetto As Control In Lista
                With Oggetto
                    If .Height > PosLeftRiga Then
                        ' As at form level, the row height is the tallest control plus an extra
                        ' set by the control that last raised it: grids add 1% and date boxes 2%
                        ' of the screen height, and panels add no extra here.
                        PosLeftRiga = .Height
                        ' differenza tra Altezza Oggetti nella riga
                        If TypeOf Oggetto Is MyDataGrid Then
                            PosLeftRiga += CInt(My.Computer.Screen.Bounds.Height * 0.01)
                        ElseIf TypeOf Oggetto Is MyDateBox Then
                            PosLeftRiga += CInt(My.Computer.Screen.Bounds.Height * 0.02)
                        End If
                    End If
                End With
            Next
            ' assegnamento PosLeft standard di ogni riga
            For Each Oggetto As Control In Lista
                ' differenziazione del posizionamento del combobox rispetto agli alltri oggetti
                ' in seguito al problema della altezza minima del combobox
                With Oggetto
                    If TypeOf Oggetto Is MyComboBox Then
                        ' Combo boxes are placed a quarter percent of the screen height lower than
                        ' plain centring. With PosTop 5, a row height of 30 and a combo 21 pixels
                        ' high on a 1080 screen, Top = CInt(5 + (30 - 21 + 5.4) / 2) = CInt(12.2)
                        ' = 12, against CInt(9.5) = 10 for centring alone.
                        .Top = CInt(PosTop + (PosLeftRiga - .Height + My.Computer.Screen.Bounds.Height * 0.005) / 2)
                    Else
                        .Top = CInt(PosTop + (PosLeftRiga - .Height) / 2)
                    End If
                    ' MaxTopPanel tracks the lowest bottom edge of any child, which is used below
                    ' to grow the container.
                    If .Top + .Height > MaxTopPanel Then
                        MaxTopPanel = .Top + .Height
                    End If
                End With
            Next
            ' aggiungo PosLeft alla Posizione Top di Partenza
            PosTop += PosLeftRiga + CInt(My.Computer.Screen.Bounds.Height * 0.008)
            PosLeftRiga = 0
        Next

        '///// Definitiva posizione standard degli oggetti in sequenza Left
        '/////////////////////////////////////////////////////////////
        ' Valore iniziale Posizione Controls
        Dim PosLeftStartColonna As Integer = CInt(My.Computer.Screen.Bounds.Width * 0.005)
        ' Columns start at 0.5% of the screen width with a 2% gap. MaxLeftPanel tracks the
        ' rightmost edge of all children, grids included, even though grids are still left out of
        ' the column width.
        Dim PosLeftColonna As Integer = 0
        ' Recupera la Posizione Max dell'oggetto di ogni Colonna
        For Each Lista As List(Of Control) In collControlsPosColonnaChild
            If Lista Is Nothing Then
                Exit For
            End If
            For Each Oggetto As Control In Lista
                With Oggetto
                    .Left = PosLeftStartColonna
                    ' differenza tra Larghezza Oggetti nella Colonna
                    If Not (TypeOf Oggetto Is MyDataGrid) AndAlso .Width > PosLeftColonna Then
                        PosLeftColonna = .Width
                    End If
                    If .Left + .Width > MaxLeftPanel Then
                        MaxLeftPanel = .Left + .Width
                    End If
                End With
            Next
            ' aggiungo spaziatura standard Left
            PosLeftStartColonna += PosLeftColonna + CInt(My.Computer.Screen.Bounds.Width * 0.02)
            PosLeftColonna = 0
        Next
        ' Math.Max means these adjustments only grow the container. Its height becomes at least
        ' the lowest child bottom plus 2% of the screen height, and its width at least the
        ' rightmost child edge plus the same 2%-of-height margin.
        objControl.Height = Math.Max(objControl.Height, MaxTopPanel + CInt(My.Computer.Screen.Bounds.Height * 0.02))
        objControl.Width = Math.Max(objControl.Width, MaxLeftPanel + CInt(My.Computer.Screen.Bounds.Height * 0.02))

        ' controlla se è presente una tile in un MyPanel e aumenta l'altezza
        If TypeOf objControl Is MyPanel AndAlso objControl.Text.Length > 0 Then
            ' Captioned panels get a further 2% of the screen height after the Max, so this is
            ' added even when the panel was already tall enough.
            objControl.Height = objControl.Height + CInt(My.Computer.Screen.Bounds.Height * 0.02)
        End If

    End Sub

    ''' <summary>
    ''' Definisce le collezioni dei controls
    ''' </summary>
    ''' <param name="objControl"></param>
    ''' <param name="PosizioneRiga"></param>
    ''' <param name="PosizioneColonna"></param>
    ''' <param name="collControlsPosRiga"></param>
    ''' <param name="collControlsPosColonna"></param>
    ''' <remarks></remarks>
    Private Sub PositioningCollections(ByVal objControl As Control, _
                                       ByVal PosizioneRiga As Integer, _
                                       ByVal PosizioneColonna As Integer, _
                                       ByVal collControlsPosRiga() As List(Of Control), _
                                       ByVal collControlsPosColonna() As List(Of Control))

        ' definizione della collection che servirà per subito dopo l'assegazione
        ' standard delle loro coordinate
        With objControl
            ' Row and column numbers are 1-based and stored at index n - 1, so PosizioneRiga 3
            ' goes to slot 2; zero or a negative number leaves the control out of that axis. Slots
            ' are created only when first used, so an unused slot stays Nothing, which is what
            ' stops the layout loops. Within a slot, controls keep the order in which they were
            ' registered.
            If PosizioneRiga > 0 Then
                Dim NumeroRiga As Integer = CInt(PosizioneRiga) - 1
                If collControlsPosRiga(NumeroRiga) Is Nothing Then
                    collControlsPosRiga(NumeroRiga) = New List(Of Control)
                End If
                collControlsPosRiga(NumeroRiga).Add(objControl)
            End If
            If PosizioneColonna > 0 Then
                Dim NumeroColonna As Integer = CInt(PosizioneColonna) - 1
                If collControlsPosColonna(NumeroColonna) Is Nothing Then
                    collControlsPosColonna(NumeroColonna) = New List(Of Control)
                End If
                collControlsPosColonna(NumeroColonna).Add(objControl)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Effettua la configurazione standard dell'oggetto e del controllo, recuperando il Nome 
    ''' della Descrizione associata
    ''' </summary>
    ''' <param name="ActiveForm"></param>
    ''' <param name="objControl"></param>
    ''' <param name="RigaDB">Parametro forzante richiesto per gestire il DatFiled del campo
    ''' </param>
    ''' <remarks>Tramite questo si vuole evitare codice Ripetitivo e vuoto nei Form
    ''' </remarks>
    Private Sub ConfigurazioneStandardSingleObj(ByVal ActiveForm As Form, _
                                                ByVal objControl As Control, _
                                                Optional ByVal RigaDB As Object = Nothing)

        ' compara il nome della variabile che ha inviato questosub e carica
        ' il valore Descrizione corretto in base alla Lingua del Software
        If TypeOf objControl Is MyLabel Then

            Dim MyObjMyLabel As MyLabel = CType(objControl, MyLabel)
            With MyObjMyLabel

                ' A positive IndiceDescrizione replaces the designer text with the description for
                ' the current language; an index missing from the dictionary throws
                ' KeyNotFoundException.
                If .IndiceDescrizione > 0 Then
                    .Text = DescrizioniInLingua(.IndiceDescrizione)
                End If

                ' A plain AutoSize Label with the same font and text is added to the form only to
                ' measure how wide and tall the text renders; it is removed and disposed at the
                ' end of this branch.
                Dim lblMisura As New Label ' new
                lblMisura.Width = 0
                lblMisura.Height = 0
                lblMisura.Font = objControl.Font
                lblMisura.AutoSize = True
                lblMisura.Text = objControl.Text.Trim
                ActiveForm.Controls.Add(lblMisura)
                Dim MaxWidth As Integer
                ' A label with any border style gets a 1-pixel black border, whatever colour the
                ' designer set.
                If .BackgroundStyle.Border <> eStyleBorderType.None Then
                    .BackgroundStyle.BorderColor = Color.Black
                    .BackgroundStyle.BorderWidth = 1
                End If
                ' Multiline labels wrap at 15% of the screen width and the others at 50%: 288 and
                ' 960 pixels on a 1920-pixel screen.
                MaxWidth = CInt(My.Computer.Screen.Bounds.Width * 0.15)
                If Not .IsMultiLine Then
                    MaxWidth = CInt(My.Computer.Screen.Bounds.Width * 0.5)
                End If
                ' Wrapping runs only for AutoSize labels whose measured text is wider than the
                ' limit. Characters are added to the measuring label until its width reaches the
                ' limit, the current word is then completed up to the next space so no word is
                ' split, and the piece is appended with a line break while the space is skipped.
                ' Each line break also adds 10 pixels of top padding.
                If .AutoSize AndAlso lblMisura.Width > MaxWidth Then
                    ' (riformatta automaticamente in 2 righe)
                    Dim i As Integer = 0
                    lblMisura.Text = String.Empty
                    lblMisura.Width = MaxWidth
                    lblMisura.Height = 0
                    Dim strMyObjMyLabel As String
                    strMyObjMyLabel = .Text.Trim
                    .Text = String.Empty
                    While i < strMyObjMyLabel.Length

                        ' For example, if the limit is reached inside "consegna" in "Data di
                        ' consegna prevista", the first piece runs on to "Data di consegna", the
                        ' space is skipped and "prevista" starts the next line. A single word
                        ' longer than the limit stays whole on its own line.
                        While (i < strMyObjMyLabel.Length AndAlso lblMisura.Width < MaxWidth)
                            lblMisura.Text &= strMyObjMyLabel(i)
                            i = i + 1
                        End While

                        Do While i < strMyObjMyLabel.Length AndAlso strMyObjMyLabel(i) <> " "
                            lblMisura.Text &= strMyObjMyLabel(i)
                            i = i + 1
                        Loop

                        .Text &= lblMisura.Text
                        If i < strMyObjMyLabel.Length Then
                            .Text &= Environment.NewLine
                            .BackgroundStyle.PaddingTop += 10 ' occorre aumentare lo spazioTopin caso di piu' righe Label
                            i = i + 1
                        End If

                        lblMisura.Text = String.Empty

                    End While
                    ' Measuring the final wrapped text gives the width and height of the
                    ' multi-line result, which the AutoSize branch below copies onto the label.
                    lblMisura.Text = .Text
                End If
                ' assegno il primo valore
                .BackgroundStyle.PaddingTop += 5

                ' PaddingTop is increased, not set, so it adds to any padding from the designer or
                ' from an earlier call. The total is then added to the height: a measured height
                ' of 30 with one line break and no designer padding gives 30 + 10 + 5 = 45.
                If .AutoSize Then
                    .Width = lblMisura.Width
                    .Height = lblMisura.Height
                End If
                .Height = .Height + .BackgroundStyle.PaddingTop

                ' Far alignment sets, rather than adds, 5 pixels of right padding.
                If .BackgroundStyle.TextAlignment = eStyleTextAlignment.Far Then
                    .BackgroundStyle.PaddingRight = 5
                End If
                ActiveForm.Controls.Remove(lblMisura)
                lblMisura.Dispose()

            End With

            MyObjMyLabel = Nothing

        ElseIf TypeOf objControl Is MyLinkLabel Then

            Dim MyObjMyLinkLabel As MyLinkLabel = CType(objControl, MyLinkLabel)
            With MyObjMyLinkLabel
                ' Zeroing the size of an AutoSize link label makes it recompute its size from the
                ' text, which the width test below then reads.
                If .AutoSize Then
                    .Width = 0
                    .Height = 0
                End If
                ' The connection message comes from the language table, at the index stored in
                ' Constants.Messages.Connessione.
                .MsgConnessione = DescrizioniInLingua(Constants.Messages.Connessione)

                ' Link labels wrap at a fixed 150 pixels scaled by the screen width factor, 225
                ' with a factor of 1.5, using a ReflectionLabel to measure. The loop is the same
                ' word-completing wrap as for MyLabel, but it adds no padding and does not copy
                ' the measured size back.
                If .AutoSize AndAlso .Width > 150 * Constants.Screen.Width_FattoreMoltiplicativo Then

                    Dim lblMisura As New ReflectionLabel
                    Dim i As Integer = 0
                    lblMisura.Font = .Font
                    lblMisura.BackgroundStyle.TextAlignment = .TextAlign
                    lblMisura.Text = String.Empty
                    lblMisura.Width = 0
                    Dim strMyObjMyLinkLabel As String
                    strMyObjMyLinkLabel = .Text.Trim
                    .Text = String.Empty
                    ActiveForm.Controls.Add(lblMisura)
                    While i < strMyObjMyLinkLabel.Length

                        While (i < strMyObjMyLinkLabel.Length AndAlso lblMisura.Width < 150 * Constants.Screen.Width_FattoreMoltiplicativo)
                            lblMisura.Text &= strMyObjMyLinkLabel(i)
                            i = i + 1
                        End While

                        Do While i < strMyObjMyLinkLabel.Length AndAlso strMyObjMyLinkLabel(i) <> " "
                            lblMisura.Text &= strMyObjMyLinkLabel(i)
                            i = i + 1
                        Loop

                        .Text &= lblMisura.Text
                        lblMisura.Text = String.Empty

                        If i < strMyObjMyLinkLabel.Length Then
                            .Text &= Environment.NewLine
                            i = i + 1
                        End If

                    End While

                    ActiveForm.Controls.Remove(lblMisura)
                    lblMisura.Dispose()

                End If

            End With

            MyObjMyLinkLabel = Nothing

        ElseIf TypeOf objControl Is MyTextBox Then

            Dim MyObjMyTextBox As MyTextBox = CType(objControl, MyTextBox)
            With MyObjMyTextBox

                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If RigaDB IsNot Nothing Then
                    If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                        ' RigaDB is late-bound, so any object with an Item that accepts a column
                        ' name works. ToString turns DBNull into an empty string, and a DataField
                        ' that names a missing column makes the row throw.
                        .Text = RigaDB.Item(MyObjMyTextBox.DataField).ToString
                    End If
                End If

                ' Se il campo ha il multiline attivato lo associa alla barra di scroll
                If .Multiline Then
                    .ScrollBars = ScrollBars.Vertical
                End If

            End With

            MyObjMyTextBox = Nothing

        ElseIf TypeOf objControl Is MyTextEditor Then

            Dim MyObjMyTextEditor As MyTextEditor = CType(objControl, MyTextEditor)
            With MyObjMyTextEditor

                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If RigaDB IsNot Nothing Then
                    If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                        .Text = RigaDB.Item(MyObjMyTextEditor.DataField).ToString
                    End If
                End If

            End With

            MyObjMyTextEditor = Nothing

        ElseIf TypeOf objControl Is MyNumericBox Then

            Dim MyObjMyTextBoxNum As MyNumericBox = CType(objControl, MyNumericBox)
            With MyObjMyTextBoxNum

                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If RigaDB IsNot Nothing Then
                    If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                        .Text = RigaDB.Item(MyObjMyTextBoxNum.DataField).ToString
                    End If
                End If

            End With

            MyObjMyTextBoxNum = Nothing

        ElseIf TypeOf objControl Is MyComboBox Then

            Dim MyObjMyComboBox As MyComboBox = CType(objControl, MyComboBox)
            With MyObjMyComboBox

                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If RigaDB IsNot Nothing Then
                    If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                        .Text = RigaDB.Item(MyObjMyComboBox.DataField).ToString
                    End If
                End If

            End With

            MyObjMyComboBox = Nothing

        ElseIf TypeOf objControl Is MyTreeViewCheck Then

            Dim MyObjMyTreeViewCheck As MyTreeViewCheck = CType(objControl, MyTreeViewCheck)

            With MyObjMyTreeViewCheck

                ' The automatic width applies only when the designer width is 0: it is the longest
                ' node text at 8 pixels per character times the width factor, so 20 characters at
                ' factor 1 give 160. A preset width skips this but still goes through the clamp of
                ' 110 to 750 below.
                Dim MaxLenght As Integer = 0
                If .Width > 0 Then
                    MaxLenght = .Width
                End If
                Dim Node_tmp As MyTreeViewNodeCheck
                For Each Node_tmp In .Nodes

                    If Node_tmp.IndiceDescrizione > 0 Then
                        Node_tmp.Text = DescrizioniInLingua.Item(Node_tmp.IndiceDescrizione)
                    End If

                    If MyObjMyTreeViewCheck.Width = 0 AndAlso (Node_tmp.Text.Length * 8) * Constants.Screen.Width_FattoreMoltiplicativo > MaxLenght Then
                        MaxLenght = CInt((Node_tmp.Text.Length * 8) * Constants.Screen.Width_FattoreMoltiplicativo)
                    End If

                    Node_tmp = Nothing

                Next

                .Width = MaxLenght
                If .Width < 110 * Constants.Screen.Width_FattoreMoltiplicativo Then
                    .Width = CInt(110 * Constants.Screen.Width_FattoreMoltiplicativo)
                ElseIf .Width > 750 * Constants.Screen.Width_FattoreMoltiplicativo Then
                    .Width = CInt(750 * Constants.Screen.Width_FattoreMoltiplicativo)
                End If

                Dim NumNodesVisible As Integer = 0
                ' A MaxVisibleNodes of 0 means no cap. With more nodes than the cap, or with no
                ' nodes at all, the height is based on MaxVisibleNodes and scrolling is switched
                ' on.
                If .Nodes.Count > 0 AndAlso (.MaxVisibleNodes = 0 OrElse .Nodes.Count <= .MaxVisibleNodes) Then
                    NumNodesVisible = .Nodes.Count
                Else
                    NumNodesVisible = .MaxVisibleNodes
                    .Scrollable = True
                End If

                ' The height per node depends on how many nodes are shown and on the height of the
                ' first image. Under 8 nodes it is 21 pixels with 16-pixel images and 25
                ' otherwise; under 15 nodes it is 24 or 28; from 15 on it is a flat 20 plus 4, all
                ' scaled by the height factor. Five nodes with 16-pixel images at factor 1 give
                ' 105, and below 15 nodes the ImageList must hold at least one image.
                Select Case NumNodesVisible
                    Case Is < 8
                        Select Case .ImageList.Images(0).Height
                            Case 16
                                .Height = CInt(NumNodesVisible * 21 * Constants.Screen.Height_FattoreMoltiplicativo)
                            Case Else
                                .Height = CInt(NumNodesVisible * 25 * Constants.Screen.Height_FattoreMoltiplicativo)
                        End Select
                    Case Is < 15
                        Select Case .ImageList.Images(0).Height
                            Case 16
                                .Height = CInt(NumNodesVisible * 24 * Constants.Screen.Height_FattoreMoltiplicativo)
                            Case Else
                                .Height = CInt(NumNodesVisible * 28 * Constants.Screen.Height_FattoreMoltiplicativo)
                        End Select
                    Case Else
                        .Height = CInt(4 * Constants.Screen.Height_FattoreMoltiplicativo + NumNodesVisible * 20 * Constants.Screen.Height_FattoreMoltiplicativo)
                End Select

            End With

            MyObjMyTreeViewCheck = Nothing

        ElseIf TypeOf objControl Is MyDateBox Then

            Dim MyObjMyDateBox As MyDateBox = CType(objControl, MyDateBox)

            ' aggiungo eventuali DataField caricati da XML con le colonne collegate
            If RigaDB IsNot Nothing Then
                If MyObjMyDateBox.DataField IsNot Nothing AndAlso _
                    MyObjMyDateBox.DataField.Length > 0 Then
                    With MyObjMyDateBox
                        ' Date.Parse reads the field's text under the current culture; a DBNull
                        ' field gives empty text, which Date.Parse rejects with FormatException.
                        .Value = Date.Parse(RigaDB.Item(.DataField).ToString)
                    End With
                End If
            End If

            MyObjMyDateBox = Nothing

        ElseIf TypeOf objControl Is MyCheckBox Then

            Dim MyObjMyCheckBox As MyCheckBox = CType(objControl, MyCheckBox)

            With MyObjMyCheckBox

                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If RigaDB IsNot Nothing Then
                    If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                        ' The field is written to the caption text, not to Checked; RiempiFormObj
                        ' and SalvataggioDatiObj use Checked for the value.
                        .Text = RigaDB.Item(MyObjMyCheckBox.DataField).ToString
                    End If
                End If

            End With

            MyObjMyCheckBox = Nothing

        ElseIf TypeOf objControl Is MyDataGrid Then

            Dim MyDataGrid As MyDataGrid = CType(objControl, MyDataGrid)
            Dim intTotalGridColumnsWidth As Integer = 0
            Dim intMaxColumnCaptionHeight As Integer = 0
            Dim intCountColumns As Integer = 0

            With MyDataGrid
                ' The grid is hidden while its columns and size change and shown again at the end
                ' of this branch.
                .Visible = False 'standard assigments

                ' The delete-row prompt comes from the language table, at the message index in
                ' Constants.Messages.EliminaRigaGrid.
                .MsgElimina = DescrizioniInLingua(Constants.Messages.EliminaRigaGrid)

                ' imposta l'altezza se specificato con la proprietà MaxRow
                ' (riceditura da definizione standard)
                If .MaxRow > 0 Then
                    ' MaxRow sets the height for MaxRow data rows plus one header row, with 7%
                    ' extra: a MaxRow of 5 and a RowHeight of 20 give CInt(6 * 20 * 1.07) = 128.
                    .Height = CInt((.MaxRow + 1) * .RowHeight * 1.07)
                End If
                ' definisco il caption delle colonne e quello ottimale della larghezza della colonna
                For Each tdbgcurrColumn As MyDataGridTextColumn In .Columns
                    ' Every column is read as MyDataGridTextColumn, and a description index above
                    ' 0 sets its caption from the language table.
                    If tdbgcurrColumn.IndiceDescrizione > 0 Then

                        ' setta il caption delle colonne se verticali come stringa a rotazione verticale
                        ' (per ora nessuna gestione va letta lettera per lettera)
                        If .VerticalHeading Then
                            ' Vertical headings stack one character per line and keep at most 12
                            ' characters, while intMaxColumnCaptionHeight records the longest
                            ' stack seen so far across the columns for the caption height below. A
                            ' description "Qta" becomes Q, t and a on three lines, and an empty
                            ' description makes the final Substring throw.
                            tdbgcurrColumn.Caption = String.Empty
                            Dim MyStringaVertical As String = DescrizioniInLingua(tdbgcurrColumn.IndiceDescrizione).ToString.TrimEnd()
                            ' definizione lunghezza massima
                            If MyStringaVertical.Length > 12 Then
                                intMaxColumnCaptionHeight = 12
                                MyStringaVertical = MyStringaVertical.Substring(0, 12)
                            Else
                                If MyStringaVertical.Length > intMaxColumnCaptionHeight Then
                                    intMaxColumnCaptionHeight = MyStringaVertical.Length
                                End If
                            End If
                            For i As Integer = 0 To MyStringaVertical.Length - 2
                                tdbgcurrColumn.Caption &= MyStringaVertical.Substring(i, 1) & Environment.NewLine
                            Next
                            tdbgcurrColumn.Caption &= MyStringaVertical.Substring(MyStringaVertical.Length - 1)
                        Else
                            tdbgcurrColumn.Caption = DescrizioniInLingua(tdbgcurrColumn.IndiceDescrizione)
                        End If
                    End If
                    ' Only visible columns with a width of 0 get an automatic width: 8 pixels per
                    ' character of the longer of MaxLength and the caption, scaled and then
                    ' clamped between 80 and 400 times the width factor. The caption length counts
                    ' any inserted line breaks, so a vertical "Qta" counts as 3 + 2 × 2 = 7
                    ' characters.
                    If tdbgcurrColumn.Width = 0 AndAlso tdbgcurrColumn.Visibile Then
                        With tdbgcurrColumn
                            If .MaxLength > .Caption.Length Then
                                .Width = CInt(.MaxLength * 8 * Constants.Screen.Width_FattoreMoltiplicativo)
                            Else
                                .Width = CInt(.Caption.Length * 8 * Constants.Screen.Width_FattoreMoltiplicativo)
                            End If
                            If .Width > CInt(400 * Constants.Screen.Width_FattoreMoltiplicativo) Then
                                .Width = CInt(400 * Constants.Screen.Width_FattoreMoltiplicativo)
                            ElseIf .Width < CInt(80 * Constants.Screen.Width_FattoreMoltiplicativo) Then
                                .Width = CInt(80 * Constants.Screen.Width_FattoreMoltiplicativo)
                            End If
                        End With
                    End If

                    ' setto le proprietà delle colonne della griglia secondo 
                    ' le impostazioni standard e caricate dagli oggetti creati
                    With .Splits(tdbgcurrColumn.Split).DisplayColumns(DirectCast(tdbgcurrColumn, C1.Win.C1TrueDBGrid.C1DataColumn))
                        ' Headings, alignment, width and visibility are set on the display column
                        ' of the split given by the column's Split index.
                        .HeadingStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                        If MyDataGrid.VerticalHeading Then
                            .HeadingStyle.VerticalAlignment = C1.Win.C1TrueDBGrid.AlignVertEnum.Top
                        End If
                        If tdbgcurrColumn.ButtonStyle = True Then
                            .ButtonText = True
                        End If
                        ' Allineamento maps Centro to centre and Destra to the far side; any other
                        ' value aligns to the near side.
                        If tdbgcurrColumn.Allineamento = MyDataGridTextColumn.valAllineamento.Centro Then
                            .Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                        ElseIf tdbgcurrColumn.Allineamento = MyDataGridTextColumn.valAllineamento.Destra Then
                            .Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
                        Else
                            .Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Near
                        End If
                        .Width = tdbgcurrColumn.Width
                        If tdbgcurrColumn.Visibile Then
                            .Visible = True
                            ' Only visible columns count towards the total width and the column
                            ' count used for the grid width below; hidden ones cannot be resized.
                            intTotalGridColumnsWidth += .Width
                            intCountColumns = intCountColumns + 1
                        Else
                            .AllowSizing = False
                        End If
                        If tdbgcurrColumn.Locked Then
                            .Locked = True
                            .AllowSizing = False
                            If Not TypeOf tdbgcurrColumn Is MyDataGridCheckBoxColumn Then
                                ' Locked columns show blue text on the default control background,
                                ' except checkbox columns, which keep their own colours.
                                .Style.ForeColor = Color.Blue
                                .Style.BackColor = System.Windows.Forms.Control.DefaultBackColor
                            End If
                        End If
                    End With
                    ' recupera l'altezza max delle Colonne
                    If intMaxColumnCaptionHeight > 0 Then
                        ' The caption height is rewritten at every column with the running
                        ' maximum, so after the loop each split holds GridCaption times the
                        ' longest vertical caption minus one: a 12-character heading gives 11
                        ' caption heights. Without vertical headings it stays at one GridCaption.
                        .Splits(tdbgcurrColumn.Split).ColumnCaptionHeight = MyObjDefinition.HeightStd.GridCaption * (intMaxColumnCaptionHeight - 1)
                        .Splits(tdbgcurrColumn.Split).CaptionHeight = MyObjDefinition.HeightStd.GridCaption * (intMaxColumnCaptionHeight - 1)
                    Else
                        .Splits(tdbgcurrColumn.Split).ColumnCaptionHeight = MyObjDefinition.HeightStd.GridCaption
                        .Splits(tdbgcurrColumn.Split).CaptionHeight = MyObjDefinition.HeightStd.GridCaption
                    End If

                Next

                ' definisco le parti del grid non settabili da interfaccia
                If .Splits.Count > 1 Then ' controlla se ha più di uno split
                    ' With several splits, each split's size becomes the sum of the widths of its
                    ' visible columns.
                    For Each tmpC1Split As C1.Win.C1TrueDBGrid.Split In .Splits
                        tmpC1Split.SplitSize = 0
                        For Each tmpC1DisplayColumn As C1.Win.C1TrueDBGrid.C1DisplayColumn In tmpC1Split.DisplayColumns
                            If tmpC1DisplayColumn.Visible Then tmpC1Split.SplitSize += tmpC1DisplayColumn.Width
                        Next
                    Next
                End If

                ' recupera lo standard della larghezza del Grid
                If .AllowAddNew OrElse .VScrollBar.Style <> C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None Then
                    ' The grid width is the sum of the visible column widths plus an allowance
                    ' when rows can be added or a vertical scroll bar is shown: 5 times the factor
                    ' for fewer than 3 columns, otherwise 18. Then 2 pixels per visible column are
                    ' added. For 4 visible columns of 100 at factor 1 with a scroll bar: 400 + 18
                    ' + 8 = 426.
                    If intCountColumns < 3 Then
                        intTotalGridColumnsWidth += CInt(5 * Constants.Screen.Width_FattoreMoltiplicativo)
                    Else
                        intTotalGridColumnsWidth += CInt(18 * Constants.Screen.Width_FattoreMoltiplicativo)
                    End If
                End If
                intTotalGridColumnsWidth += (intCountColumns * 2)

                If .AllowAddNew OrElse .VScrollBar.Style <> C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None Then
                    ' The extra 15 below 200 and the cap at 950 apply only under the same scroll
                    ' or add-new condition, so a grid without them keeps whatever total its
                    ' columns give.
                    If intTotalGridColumnsWidth < CInt(200 * Constants.Screen.Width_FattoreMoltiplicativo) Then
                        intTotalGridColumnsWidth += CInt(15 * Constants.Screen.Width_FattoreMoltiplicativo)
                    ElseIf intTotalGridColumnsWidth > CInt(950 * Constants.Screen.Width_FattoreMoltiplicativo) Then
                        intTotalGridColumnsWidth = CInt(950 * Constants.Screen.Width_FattoreMoltiplicativo)
                    End If
                End If

                ' The computed total replaces the designer width, whether it is larger or smaller.
                .Width = intTotalGridColumnsWidth

                'standard ripristino visibilità
                .Visible = True

            End With

            MyDataGrid = Nothing

        ElseIf TypeOf objControl Is MyRadioButton Then

            Dim MyObjMyRadioButton As MyRadioButton = CType(objControl, MyRadioButton)
            With MyObjMyRadioButton

                ' assegna la descrizione corretto della lingua
                If .IndiceDescrizione > 0 Then
                    .Text = DescrizioniInLingua(.IndiceDescrizione)
                End If

            End With

            MyObjMyRadioButton = Nothing

        ElseIf TypeOf objControl Is MyButton Then

            Dim MyObjMyButton As MyButton = CType(objControl, MyButton)
            With MyObjMyButton

                ' imposta la larghezza corretta
                Dim intLarghezzaButton As Integer = MyObjDefinition.WidthStd.Button
                ' A button keeps its designer width only if that width is larger than the standard
                ' width and the button has a description index; otherwise the standard width from
                ' MyObjDefinition is used.
                If .Width > MyObjDefinition.WidthStd.Button AndAlso .IndiceDescrizione > 0 Then
                    intLarghezzaButton = .Width
                End If

                ' assegna la descrizione corretto della lingua
                If .IndiceDescrizione > 0 Then
                    .Text = DescrizioniInLingua(.IndiceDescrizione)
                End If

                ' riassegna a mano la larghezza corretta
                If Not .AutoSize OrElse intLarghezzaButton <> MyObjDefinition.WidthStd.Button Then
                    ' Buttons that are not AutoSize, or whose width differs from the standard, get
                    ' that width fixed. The height is saved before AutoSize is switched off and
                    ' then put back.
                    .Width = intLarghezzaButton
                    Dim IntHeight As Integer = .Height
                    .AutoSize = False
                    .Height = IntHeight
                ElseIf .AutoSize AndAlso .Height = MyObjDefinition.HeightStd.Button Then
                    ' An AutoSize button of standard height grows by half a standard height for
                    ' every full 12 characters of text: with a standard height of 30, 26
                    ' characters give 30 + 30 × 0.5 × 2 = 60.
                    .Height = CInt(MyObjDefinition.HeightStd.Button + MyObjDefinition.HeightStd.Button * 0.5 * Math.Floor(.Text.Length / 12))
                End If

            End With

            MyObjMyButton = Nothing

        ElseIf TypeOf objControl Is MyMenu Then

            Dim MyObjMyMenu As MyMenu = CType(objControl, MyMenu)

            ' definisco le Properties alle Voci di Menu del Menu
            For i As Integer = 0 To MyObjMyMenu.Items.Count - 1
                ' Only top-level items and one level of drop-down items are translated. Each
                ' drop-down item of a submenu is cast to MyMenuItem, so any other item type there
                ' throws InvalidCastException. Every translated entry is widened by 5 pixels times
                ' the factor after AutoSize.
                If TypeOf MyObjMyMenu.Items.Item(i) Is MyMenuSubMenu Then
                    Dim MyObjMyMenuSubMenu As MyMenuSubMenu = CType(MyObjMyMenu.Items.Item(i), MyMenuSubMenu)
                    With MyObjMyMenuSubMenu
                        ' assegna la descrizione corretto della lingua
                        If .IndiceDescrizione > 0 Then
                            .Text = DescrizioniInLingua(.IndiceDescrizione)
                        End If
                        .AutoSize = True
                        .Width += CInt(5 * Constants.Screen.Width_FattoreMoltiplicativo)
                    End With
                    For Each MyMenuItem As MyMenuItem In MyObjMyMenuSubMenu.DropDownItems
                        With MyMenuItem
                            ' assegna la descrizione corretto della lingua
                            If .IndiceDescrizione > 0 Then
                                .Text = DescrizioniInLingua(.IndiceDescrizione)
                            End If
                            .AutoSize = True
                            .Width += CInt(5 * Constants.Screen.Width_FattoreMoltiplicativo)
                        End With
                    Next
                ElseIf TypeOf MyObjMyMenu.Items(i) Is MyMenuItem Then
                    Dim MyMenuItemSubMenu As MyMenuItem = CType(MyObjMyMenu.Items.Item(i), MyMenuItem)
                    With MyMenuItemSubMenu
                        ' assegna la descrizione corretto della lingua
                        If .IndiceDescrizione > 0 Then
                            .Text = DescrizioniInLingua(.IndiceDescrizione)
                        End If
                        .AutoSize = True
                        .Width += CInt(5 * Constants.Screen.Width_FattoreMoltiplicativo)
                    End With
                End If
            Next

            MyObjMyMenu = Nothing

        ElseIf TypeOf objControl Is MyToolBar Then

            Dim MyObjMyToolBar As MyToolBar = CType(objControl, MyToolBar)
            ' Toolbar buttons get only their tooltip translated; the button text is left as
            ' designed.
            For Each MyMyToolbarButton As MyToolBarButton In MyObjMyToolBar.Buttons
                With MyMyToolbarButton
                    ' assegna la descrizione corretto della lingua
                    If .IndiceDescrizione > 0 Then
                        .ToolTipText = DescrizioniInLingua(.IndiceDescrizione)
                    End If
                End With
            Next

            MyObjMyToolBar = Nothing

        ElseIf TypeOf objControl Is MyMonthCalendar Then


        ElseIf TypeOf objControl Is MyPanel Then

            ' setta posizione leftt standard
            Dim MyObjMyPanel As MyPanel = CType(objControl, MyPanel)
            With MyObjMyPanel
                ' Panels are placed at 1% of the screen height from the left edge of their
                ' container. Both layout passes register panels with column 0, so this is the Left
                ' they keep.
                .Left = CInt(My.Computer.Screen.Bounds.Height * 0.01)
            End With

            MyObjMyPanel = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Routine che pulisce i campi della form specificata
    ''' </summary>
    ''' <param name="ActiveForm">Specifica la Form da Pulire</param>
    ''' <remarks></remarks>
    Public Sub AzzeraForm(ByVal ActiveForm As Form)
        ' Walks at most four levels: the form, its panels and tab controls, the containers inside
        ' those (including SuperTabControlPanel pages), and one more container level. Input
        ' controls deeper than that are not cleared, and input controls found at each level are
        ' handed to AzzeraFormObj.
        For Each Obj As Control In ActiveForm.Controls
            If TypeOf Obj Is MyNumericBox OrElse TypeOf Obj Is MyTextBox OrElse _
                TypeOf Obj Is MyTextEditor OrElse TypeOf Obj Is MyComboBox OrElse TypeOf Obj Is MyDateBox OrElse _
                TypeOf Obj Is MyCheckBox OrElse TypeOf Obj Is MyTreeViewCheck Then
                AzzeraFormObj(Obj)
            ElseIf TypeOf Obj Is MyPanel OrElse TypeOf Obj Is MyTabControl Then
                For Each Obj_2 As Control In Obj.Controls
                    'modifiche nuova interfaccia
                    If TypeOf Obj_2 Is MyPanel OrElse TypeOf Obj_2 Is MyTabControl OrElse _
                            TypeOf Obj_2 Is DevComponents.DotNetBar.SuperTabControlPanel Then
                        For Each objChild As Control In Obj_2.Controls
                            If TypeOf objChild Is MyPanel OrElse TypeOf objChild Is MyTabControl OrElse _
                            TypeOf objChild Is DevComponents.DotNetBar.SuperTabControlPanel Then
                                For Each objGrandChild As Control In objChild.Controls
                                    If TypeOf objGrandChild Is MyNumericBox OrElse _
                                        TypeOf objGrandChild Is MyTextBox OrElse TypeOf objGrandChild Is MyTextEditor OrElse _
                                        TypeOf objGrandChild Is MyComboBox OrElse TypeOf objGrandChild Is MyDateBox OrElse _
                                    TypeOf objGrandChild Is MyCheckBox OrElse TypeOf objGrandChild Is MyTreeViewCheck Then
                                        AzzeraFormObj(objGrandChild)
                                    End If
                                Next
                            Else
                                If TypeOf objChild Is MyNumericBox OrElse TypeOf objChild Is MyTextBox OrElse _
                                    TypeOf objChild Is MyTextEditor OrElse TypeOf objChild Is MyComboBox OrElse TypeOf objChild Is MyDateBox OrElse _
                                    TypeOf objChild Is MyCheckBox OrElse TypeOf objChild Is MyTreeViewCheck Then
                                    AzzeraFormObj(objChild)
                                End If
                            End If
                        Next
                    Else
                        If TypeOf Obj_2 Is MyNumericBox OrElse TypeOf Obj_2 Is MyTextBox OrElse _
                            TypeOf Obj_2 Is MyTextEditor OrElse TypeOf Obj_2 Is MyComboBox OrElse TypeOf Obj_2 Is MyDateBox OrElse _
                            TypeOf Obj_2 Is MyCheckBox OrElse TypeOf Obj_2 Is MyTreeViewCheck Then
                            AzzeraFormObj(Obj_2)
                        End If
                    End If
                Next
            End If

        Next

    End Sub

    ''' <summary>
    ''' Azzera il singolo oggetto appartenente alla form
    ''' </summary>
    ''' <param name="objControl"></param>
    ''' <remarks></remarks>
    Private Sub AzzeraFormObj(ByVal objControl As Object)
        If TypeOf objControl Is MyNumericBox Then

            With CType(objControl, MyNumericBox)
                ' Setting Text to Nothing empties the box; SalvataggioDatiObj later saves an empty
                ' numeric box as its Minimum.
                .Text = Nothing
            End With

        ElseIf TypeOf objControl Is MyTextBox Then

            With CType(objControl, MyTextBox)
                .Text = Nothing
            End With

        ElseIf TypeOf objControl Is MyTextEditor Then

            With CType(objControl, MyTextEditor)
                .Text = Nothing
            End With

        ElseIf TypeOf objControl Is MyComboBox Then

            With CType(objControl, MyComboBox)
                .Text = Nothing
            End With

        ElseIf TypeOf objControl Is MyDateBox Then

            ' Clearing a date box sets it to the current date and time, not to an empty value.
            CType(objControl, MyDateBox).Value = Date.Now

        ElseIf TypeOf objControl Is MyCheckBox Then

            CType(objControl, MyCheckBox).Checked = False

        ElseIf TypeOf objControl Is MyTreeViewCheck Then

            Dim MyObjMyTreeViewCheck As MyTreeViewCheck = CType(objControl, MyTreeViewCheck)
            ' ripristina le immagini su OFF dei nodi della Treeview
            For Each Node_tmp As MyTreeViewNodeCheck In MyObjMyTreeViewCheck.Nodes
                ' Tree nodes record their checked state in the image key: OFF here and ON in
                ' RiempiFormObj, and SalvataggioDatiObj saves the Tag of every node whose key is
                ' ON.
                Node_tmp.ImageKey = "OFF"
                Node_tmp.SelectedImageKey = "OFF"
            Next

        End If

    End Sub

    ''' <summary>
    ''' Gestisce l'aggiornamento degli oggetti presenti su una form senza 
    ''' dover ripetere ogni volta l'istruzione per ogni oggetto della stessa
    ''' </summary>
    ''' <param name="ActiveForm"></param>
    ''' <remarks>Pulizia dei campi della form richiamate e
    ''' </remarks>
    Public Sub RiempiForm(ByVal ActiveForm As Form, _
                          ByVal dataRowAttivo As Object)

        ' Reaches fewer levels than AzzeraForm: direct input controls, input controls inside
        ' top-level panels and tab controls, and input controls inside MyPanel children of those.
        ' Any other container at the second level is not entered.
        For Each Obj As Control In ActiveForm.Controls
            If TypeOf Obj Is MyNumericBox OrElse TypeOf Obj Is MyTextBox OrElse _
                 TypeOf Obj Is MyTextEditor OrElse TypeOf Obj Is MyComboBox OrElse TypeOf Obj Is MyDateBox OrElse _
                TypeOf Obj Is MyCheckBox OrElse TypeOf Obj Is MyTreeViewCheck Then
                RiempiFormObj(Obj, dataRowAttivo)
                'occorre definire le regole
            ElseIf TypeOf Obj Is MyPanel OrElse TypeOf Obj Is MyTabControl Then
                For Each Obj_2 As Control In Obj.Controls
                    If TypeOf Obj_2 Is MyPanel Then 'we do not test MyTabControl because there are procedures for TabControl
                        For Each objChild As Control In Obj_2.Controls
                            If TypeOf objChild Is MyNumericBox OrElse TypeOf objChild Is MyTextBox OrElse _
                                 TypeOf objChild Is MyTextEditor OrElse TypeOf objChild Is MyComboBox OrElse TypeOf objChild Is MyDateBox OrElse _
                                TypeOf objChild Is MyCheckBox OrElse TypeOf objChild Is MyTreeViewCheck Then
                                RiempiFormObj(objChild, dataRowAttivo)
                            End If
                        Next
                    Else
                        If TypeOf Obj_2 Is MyNumericBox OrElse TypeOf Obj_2 Is MyTextBox OrElse _
                             TypeOf Obj_2 Is MyTextEditor OrElse TypeOf Obj_2 Is MyComboBox OrElse TypeOf Obj_2 Is MyDateBox OrElse _
                                TypeOf Obj_2 Is MyCheckBox OrElse TypeOf Obj_2 Is MyTreeViewCheck Then
                            RiempiFormObj(Obj_2, dataRowAttivo)
                        End If
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Gestisce l'inserimento delle proprietà dei singoli oggetti della Form in base al DataRow
    ''' </summary>
    ''' <param name="objControl"></param>
    ''' <param name="drAttivo"></param>
    ''' <remarks></remarks>
    Private Sub RiempiFormObj(ByVal objControl As Control, _
                              ByVal drAttivo As Object)

        If TypeOf objControl Is MyNumericBox Then

            With CType(objControl, MyNumericBox)

                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If ((.DataField IsNot Nothing AndAlso .DataField.Length > 0) AndAlso drAttivo.Table.Columns.Contains(.DataField)) Then
                    Dim Valore As Object = drAttivo.Item(.DataField)
                    ' A DBNull field arrives as its empty ToString, so the text is cleared.
                    If Valore.ToString IsNot DBNull.Value Then
                        .Text = Valore.ToString
                    End If
                End If

            End With

        ElseIf TypeOf objControl Is MyTextBox Then

            With CType(objControl, MyTextBox)
                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If ((.DataField IsNot Nothing AndAlso .DataField.Length > 0) AndAlso drAttivo.Table.Columns.Contains(.DataField)) Then
                    Dim Valore As Object = drAttivo.Item(.DataField)
                    If Valore.ToString IsNot DBNull.Value Then
                        .Text = Valore.ToString
                    End If
                End If

            End With

        ElseIf TypeOf objControl Is MyTextEditor Then

            With CType(objControl, MyTextEditor)
                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If ((.DataField IsNot Nothing AndAlso .DataField.Length > 0) AndAlso _
                    drAttivo.Table.Columns.Contains(.DataField)) Then
                    Dim Valore As Object = drAttivo.Item(.DataField)
                    If Valore.ToString IsNot DBNull.Value Then
                        .Text = Valore.ToString
                    End If
                End If

            End With

        ElseIf TypeOf objControl Is MyComboBox Then

            With CType(objControl, MyComboBox)

                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If (.DataField IsNot Nothing AndAlso .DataField.Length > 0) AndAlso drAttivo.Table.Columns.Contains(.DataField) Then
                    Dim Valore As Object = drAttivo.Item(.DataField)
                    If Valore.ToString IsNot DBNull.Value Then
                        ' For a DropDownList combo the stored value is selected through
                        ' SelectedValue, and DBNull clears the selection with -1. A combo of
                        ' another style that has a DataSource needs the field to hold integer
                        ' text, since it goes through Integer.Parse; any other combo has its text
                        ' set directly.
                        If .DropDownStyle = ComboBoxStyle.DropDownList Then
                            If drAttivo.Item(.DataField) Is DBNull.Value Then
                                .SelectedIndex = -1
                            Else
                                .SelectedValue = drAttivo.Item(.DataField)
                            End If
                        ElseIf .DataSource IsNot Nothing AndAlso drAttivo.Item(.DataField) IsNot DBNull.Value Then
                            .SelectedValue = Integer.Parse(CStr(drAttivo.Item(.DataField)))
                        Else
                            If drAttivo.Item(.DataField) IsNot DBNull.Value Then
                                .Text = drAttivo.Item(.DataField).ToString
                            End If
                        End If
                    End If
                End If

            End With

        ElseIf TypeOf objControl Is MyDateBox Then

            With CType(objControl, MyDateBox)

                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If (.DataField IsNot Nothing AndAlso .DataField.Length > 0) AndAlso drAttivo.Table.Columns.Contains(.DataField) Then
                    ' The date is applied only when the field is not DBNull, not Date.MinValue and
                    ' later than the fixed lower limit in the code, and DirectCast requires the
                    ' field to hold a Date. Any other value leaves the box showing what it had,
                    ' such as the current date after AzzeraForm.
                    If drAttivo.Item(.DataField) IsNot DBNull.Value Then
                        If drAttivo.Item(.DataField) <> Date.MinValue Then
                            If DirectCast(drAttivo.Item(.DataField), Date) > #1/1/1900# Then
                                .Value = DirectCast(drAttivo.Item(.DataField), Date)
                            End If
                        End If
                    End If
                End If

            End With

        ElseIf TypeOf objControl Is MyCheckBox Then

            With CType(objControl, MyCheckBox)

                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If (.DataField IsNot Nothing AndAlso .DataField.Length > 0) AndAlso drAttivo.Table.Columns.Contains(.DataField) _
                    AndAlso drAttivo.Item(.DataField) IsNot DBNull.Value Then
                    ' A missing column or a DBNull unchecks the box; otherwise CBool converts the
                    ' field.
                    .Checked = CBool(drAttivo.Item(.DataField))
                Else
                    .Checked = False
                End If

            End With

        ElseIf TypeOf objControl Is MyTreeViewCheck Then

            With CType(objControl, MyTreeViewCheck)
                ' aggiungo eventuali DataField caricati da XML con le colonne collegate
                If (.DataField IsNot Nothing AndAlso .DataField.Length > 0) AndAlso drAttivo.Table.Columns.Contains(.DataField) Then

                    ' imposta su ON le immagini dei nodi della Treeview presenti nel valore
                    If drAttivo.Item(.DataField) IsNot DBNull.Value AndAlso drAttivo.Item(.DataField).ToString.Trim.Length > 0 Then
                        ' The field is a comma-separated list of node Tags, as written by
                        ' SalvataggioDatiObj: "3,7," turns on the nodes tagged 3 and 7, and the
                        ' trailing empty item matches nothing. Items are not trimmed, so "3, 7"
                        ' matches only 3. Nodes that are not listed keep their current key, so
                        ' calling AzzeraForm first is what resets them.
                        For Each value_tmp As String In drAttivo.Item(.DataField).ToString.Split(","c)
                            For Each Node_tmp As MyTreeViewNodeCheck In .Nodes
                                If Node_tmp.Tag.ToString = value_tmp Then
                                    Node_tmp.ImageKey = "ON"
                                    Node_tmp.SelectedImageKey = "ON"
                                End If
                            Next
                        Next
                    End If

                End If
            End With

        End If

    End Sub

    ''' <summary>
    ''' Crea una tabella Vuota basandosi sulle colonne che vengono definite nella Frm 
    ''' Attraverso la proprietà DataField. NOTA: il Tipo della colonna viene dedotto dal
    ''' Tipo del Control (es Stringa, Data, Intero ecc)
    ''' </summary>
    ''' <param name="ActiveForm">Specifica la form di cui si vogliono esplorare le colonne</param>
    ''' <returns>Ritorna una tabella Vuota </returns>
    ''' <remarks>Utilizzata per le stampe o per gli export excel, così non è più necessario dichiarare a parte 
    ''' Tutte le colonne ma SONO UTILIZZABILI SOLO quelle con un Datafield 
    ''' </remarks>
    Public Function CreateTable(ByVal ActiveForm As Form) As DataTable

        ' Column names come from DataField and column types from the kind of control. Only the
        ' form and one level of panel or tab children are scanned, so input controls inside deeper
        ' containers are not included. Two controls with the same DataField make Columns.Add throw
        ' DuplicateNameException.
        Dim dtNew As New DataTable

        For Each ctrObj As Control In ActiveForm.Controls
            If TypeOf ctrObj Is MyNumericBox OrElse TypeOf ctrObj Is MyTextBox OrElse _
                TypeOf ctrObj Is MyTextEditor OrElse TypeOf ctrObj Is MyComboBox OrElse TypeOf ctrObj Is MyDateBox OrElse _
                TypeOf ctrObj Is MyCheckBox OrElse TypeOf ctrObj Is MyTreeViewCheck Then
                CreateTableObj(ctrObj, dtNew)
            ElseIf TypeOf ctrObj Is MyPanel OrElse TypeOf ctrObj Is MyTabControl Then
                For Each ctrObj_2 As Control In ctrObj.Controls
                    If TypeOf ctrObj_2 Is MyNumericBox OrElse TypeOf ctrObj_2 Is MyTextBox OrElse _
                        TypeOf ctrObj_2 Is MyTextEditor OrElse TypeOf ctrObj_2 Is MyComboBox OrElse TypeOf ctrObj_2 Is MyDateBox OrElse _
                        TypeOf ctrObj_2 Is MyCheckBox OrElse TypeOf ctrObj_2 Is MyTreeViewCheck Then
                        CreateTableObj(ctrObj_2, dtNew)
                    End If
                Next
            End If
        Next

        ' The returned table has columns but no rows.
        Return dtNew

    End Function

    ''' <summary>
    ''' Singola Parte Aggiunta del Result finale
    ''' </summary>
    ''' <param name="objControl"></param>
    ''' <param name="dtNew"></param>
    ''' <remarks></remarks>
    Private Sub CreateTableObj(ByVal objControl As Control, _
                               ByVal dtNew As DataTable)

        If TypeOf objControl Is MyNumericBox Then

            With CType(objControl, MyNumericBox)
                If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    ' Numeric boxes with no decimal places map to Int32 columns, and all others to
                    ' Double.
                    If .DecimalPlaces = 0 Then
                        dtNew.Columns.Add(.DataField, GetType(System.Int32))
                    Else
                        dtNew.Columns.Add(.DataField, GetType(System.Double))
                    End If
                End If
            End With

        ElseIf TypeOf objControl Is MyDateBox Then

            With CType(objControl, MyDateBox)
                If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    dtNew.Columns.Add(.DataField, GetType(System.DateTime))
                End If
            End With

        ElseIf TypeOf objControl Is MyTextBox Then

            With CType(objControl, MyTextBox)
                If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    dtNew.Columns.Add(.DataField, GetType(System.String))
                End If
            End With

        ElseIf TypeOf objControl Is MyTextEditor Then

            With CType(objControl, MyTextEditor)
                If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    dtNew.Columns.Add(.DataField, GetType(System.String))
                End If
            End With

        ElseIf TypeOf objControl Is MyComboBox Then

            With CType(objControl, MyComboBox)
                If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    ' OCCORRE VERIFICARE IL VALUEMEMBER daxchè il DataField
                    ' Essendo una Combo , Può essere Che Contenga La stringa Anzichè il valore 
                    If .DropDownStyle = ComboBoxStyle.DropDownList Then
                        ' A DropDownList combo is given an Int32 column for its selected value; a
                        ' combo of any other style is given a String column for its text.
                        dtNew.Columns.Add(.DataField, GetType(System.Int32))
                    Else
                        dtNew.Columns.Add(.DataField, GetType(System.String))
                    End If
                End If
            End With

        ElseIf TypeOf objControl Is MyCheckBox Then

            With CType(objControl, MyCheckBox)
                If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    dtNew.Columns.Add(.DataField, GetType(System.Boolean))
                End If
            End With

        ElseIf TypeOf objControl Is MyTreeViewCheck Then

            With CType(objControl, MyTreeViewCheck)
                If .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    dtNew.Columns.Add(.DataField, GetType(System.String))
                End If
            End With

        End If

    End Sub

    ''' <summary>
    ''' Effettua i controlli in salvataggio, e nel caso sia coinvolta una Tabella 
    ''' effettua l'aggiornamento del record attivo 
    ''' </summary>
    ''' <param name="ActiveForm">Specifica la Form di cui salvare gli oggetti presenti</param>
    ''' <param name="RigaDB">specifica la RigaDB su cui salvare i dati
    ''' opzionale, può essere omessa se non coinvolto un DB</param>
    ''' <returns>Un Boolean che specifica se sono stati successi o meno i Salvataggi</returns>
    ''' <remarks>Utilizzata per inserire e/o modificare dei dati inseriti dall'utente nella Form
    ''' </remarks>
    Public Function SalvataggioDati(ByVal ActiveForm As Form, Optional ByVal RigaDB As Object = Nothing) As Boolean

        ' Controls are validated and written in the order of the Controls collections. The first
        ' failing control stops the walk and returns False, and every control before it has
        ' already written its value to RigaDB. The walk reaches the same levels as RiempiForm.
        For Each ctrObj As Control In ActiveForm.Controls
            If TypeOf ctrObj Is MyNumericBox OrElse TypeOf ctrObj Is MyTextBox OrElse _
                TypeOf ctrObj Is MyTextEditor OrElse TypeOf ctrObj Is MyComboBox OrElse TypeOf ctrObj Is MyDateBox OrElse _
                TypeOf ctrObj Is MyCheckBox OrElse TypeOf ctrObj Is MyTreeViewCheck Then
                If Not SalvataggioDatiObj(ctrObj, RigaDB) Then Return False
            ElseIf TypeOf ctrObj Is MyPanel OrElse TypeOf ctrObj Is MyTabControl Then
                For Each ctrObj_2 As Control In ctrObj.Controls
                    If TypeOf ctrObj_2 Is MyPanel Then
                        For Each ctrObj_child As Control In ctrObj_2.Controls
                            If TypeOf ctrObj_child Is MyNumericBox OrElse TypeOf ctrObj_child Is MyTextBox OrElse _
                            TypeOf ctrObj_child Is MyTextEditor OrElse TypeOf ctrObj_child Is MyComboBox OrElse TypeOf ctrObj_child Is MyDateBox OrElse _
                                TypeOf ctrObj_child Is MyCheckBox OrElse TypeOf ctrObj_child Is MyTreeViewCheck Then
                                If Not SalvataggioDatiObj(ctrObj_child, RigaDB) Then Return False
                            End If
                        Next
                    Else
                        If TypeOf ctrObj_2 Is MyNumericBox OrElse TypeOf ctrObj_2 Is MyTextBox OrElse _
                            TypeOf ctrObj_2 Is MyTextEditor OrElse TypeOf ctrObj_2 Is MyComboBox OrElse TypeOf ctrObj_2 Is MyDateBox OrElse _
                            TypeOf ctrObj_2 Is MyCheckBox OrElse TypeOf ctrObj_2 Is MyTreeViewCheck Then
                            If Not SalvataggioDatiObj(ctrObj_2, RigaDB) Then Return False
                        End If
                    End If
                Next
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Effettua i controlli in salvataggio, e nel caso sia coinvolta una Tabella 
    ''' effettua l'aggiornamento del record attivo 
    ''' </summary>
    ''' <param name="objControl">Indica l'oggetto Control attuale da controllare</param>
    ''' <param name="RigaDB">Riga Attuale del database o del DataTable su cui effettuare l'aggiornamento</param>
    ''' <returns>Ritorna False se i Dati non sono Corretti per la Form attivata
    ''' </returns>
    ''' <remarks>
    ''' Permette quindi di gestire un caso Base di Controllo che può essere poi integrato o modificato a piacere
    ''' </remarks>
    Public Function SalvataggioDatiObj(ByVal objControl As Object, Optional ByVal RigaDB As Object = Nothing) As Boolean

#Region " MyNumericBox "

        If TypeOf objControl Is MyNumericBox Then

            With CType(objControl, MyNumericBox)

                ' effettua il controllo delle box obbligatorie
                If .IndiceMsg > 0 Then
                    ' A positive IndiceMsg marks the control as required. Empty or blank text
                    ' shows that description in a warning box titled with the Attenzione
                    ' description, moves the focus to the control and fails the save; the other
                    ' control types below repeat this check.
                    If .Text.Trim.Length = 0 Then
                        MessageBox.Show(DescrizioniInLingua(.IndiceMsg), DescrizioniInLingua(Constants.Messages.Attenzione), _
                                                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        .Focus()
                        Return False
                    End If
                End If

                ' gestione Salvataggio sulla riga dati collegata se è stata specificata
                If RigaDB IsNot Nothing AndAlso .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    ' An empty numeric box stores its Minimum rather than DBNull; otherwise the
                    ' text is stored as it is.
                    If .Text.Trim.Length > 0 Then
                        RigaDB.Item(.DataField) = .Text
                    Else
                        RigaDB.Item(.DataField) = .Minimum
                    End If
                End If

            End With

#End Region

#Region " MyTextBox "

        ElseIf TypeOf objControl Is MyTextBox Then

            With CType(objControl, MyTextBox)

                ' effettua il controllo delle box obbligatorie
                If .IndiceMsg > 0 Then
                    If .Text.Trim.Length = 0 Then
                        MessageBox.Show(DescrizioniInLingua(.IndiceMsg), DescrizioniInLingua(Constants.Messages.Attenzione), _
                                                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        .Focus()
                        Return False
                    End If
                End If

                ' gestione Salvataggio sulla riga dati collegata se è stata specificata
                If RigaDB IsNot Nothing AndAlso .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    RigaDB.Item(.DataField) = .Text
                End If

            End With

#End Region

#Region " MyTextEditor "

        ElseIf TypeOf objControl Is MyTextEditor Then

            With CType(objControl, MyTextEditor)

                ' effettua il controllo delle box obbligatorie
                If .IndiceMsg > 0 Then
                    If .Text.Trim.Length = 0 Then
                        MessageBox.Show(DescrizioniInLingua(.IndiceMsg), DescrizioniInLingua(Constants.Messages.Attenzione), _
                                                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        .Focus()
                        Return False
                    End If
                End If

                ' gestione Salvataggio sulla riga dati collegata se è stata specificata
                If RigaDB IsNot Nothing AndAlso .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    RigaDB.Item(.DataField) = .Text
                End If

            End With

#End Region

#Region " MyComboBox "

        ElseIf TypeOf objControl Is MyComboBox Then

            With CType(objControl, MyComboBox)

                ' effettua il controllo delle box obbligatorie
                If .IndiceMsg > 0 Then
                    If .Text.Trim.Length = 0 Then
                        MessageBox.Show(DescrizioniInLingua(.IndiceMsg), DescrizioniInLingua(Constants.Messages.Attenzione), _
                                                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        .Focus()
                        Return False
                    End If
                End If

                ' gestione Salvataggio sulla riga dati collegata se è stata specificata
                If RigaDB IsNot Nothing AndAlso .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    If .DropDownStyle = ComboBoxStyle.DropDownList Then
                        ' DropDownList combos store SelectedValue, or DBNull when nothing is
                        ' selected; combos of other styles store the typed text.
                        If Not .SelectedValue Is Nothing Then
                            RigaDB.Item(.DataField) = .SelectedValue
                        Else
                            RigaDB.Item(.DataField) = DBNull.Value
                        End If
                    Else
                        RigaDB.Item(.DataField) = .Text
                    End If
                End If

            End With

#End Region

#Region " MyDateBox "

        ElseIf TypeOf objControl Is MyDateBox Then

            With CType(objControl, MyDateBox)

                ' effettua il controllo delle box obbligatorie
                If .IndiceMsg > 0 Then
                    If .Text.Trim.Length = 0 Then
                        MessageBox.Show(DescrizioniInLingua(.IndiceMsg), DescrizioniInLingua(Constants.Messages.Attenzione), _
                                                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        .Focus()
                        Return False
                    End If
                End If

                ' gestione Salvataggio sulla riga dati collegata se è stata specificata
                If RigaDB IsNot Nothing AndAlso .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    ' The box's NoDataValue text stands for no date and stores DBNull; the Short
                    ' format keeps only the date part without the time, and other formats store
                    ' both date and time.
                    If .Text = .NoDataValue Then
                        RigaDB.Item(.DataField) = DBNull.Value
                    ElseIf .Format = DateTimePickerFormat.Short Then
                        RigaDB.Item(.DataField) = .Value.Date
                    Else
                        RigaDB.Item(.DataField) = .Value
                    End If
                End If

            End With

#End Region

#Region " MyCheckBox "

        ElseIf TypeOf objControl Is MyCheckBox Then

            With CType(objControl, MyCheckBox)

                ' gestione Salvataggio sulla riga dati collegata se è stata specificata
                If RigaDB IsNot Nothing AndAlso .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    ' Checked is always written as True or False, so a saved check box never
                    ' leaves DBNull in the row.
                    If .Checked Then
                        RigaDB.Item(.DataField) = True
                    Else
                        RigaDB.Item(.DataField) = False
                    End If
                End If

            End With

#End Region

#Region " MyTreeViewCheck "

        ElseIf TypeOf objControl Is MyTreeViewCheck Then

            With CType(objControl, MyTreeViewCheck)

                ' effettua il controllo delle box obbligatorie [ancora nessun controllo]

                ' gestione Salvataggio sulla riga dati collegata se è stata specificata
                If RigaDB IsNot Nothing AndAlso .DataField IsNot Nothing AndAlso .DataField.Length > 0 Then
                    ' The field is rebuilt from empty each time, appending the Tag of every ON
                    ' node followed by a comma, in node order: nodes tagged 3 and 7 give "3,7,",
                    ' and no node on gives an empty string. Tree views have no required-field
                    ' check.
                    RigaDB.Item(.DataField) = String.Empty
                    For Each itemNode_temp As MyTreeViewNodeCheck In CType(objControl, MyTreeViewCheck).Nodes
                        ' se il nodo è spuntato allora aggiungo il valore nell'elenco dei nodi spuntati
                        If itemNode_temp.ImageKey = "ON" Then
                            RigaDB.Item(.DataField) = RigaDB.Item(.DataField).ToString & itemNode_temp.Tag.ToString & ","
                        End If
                    Next
                End If

            End With

#End Region

        End If

        ' Controls of types not handled above pass without validation.
        Return True

    End Function


#End Region

End Class
