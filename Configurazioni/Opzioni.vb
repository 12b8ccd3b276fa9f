Imports FunzioniComuni
Imports GestioneDB
Imports Configurazioni.Fatture


''' <summary>
''' Holds the program preferences in memory and stores them as Codice/Valore string pairs in two
''' Parametri.xml files. The user file under PercorsoFilesXML holds language, invoice path,
''' backup path, screen size and update-test date. The shared file under PercorsoFilesDB holds
''' everything else. Each property has a backing field whose initializer is the value kept when
''' no row for it is read.
''' </summary>
Public Class Opzioni

#Region "Enums"
    ''' <summary>
    ''' The RegimeFiscale property and its stored value are plain Integers, with 0 as Normale
    ''' per the field's own comment. A stored number maps to a member only while these values
    ''' stay fixed.
    ''' </summary>
    Public Enum RegimeFiscaleEnum
        Normale = 0
        Minimi = 1
        Forfettario = 2
        Occasionali = 3
    End Enum

    ''' <summary>
    ''' Saved in the shared file as its Integer value, and read back through a numeric
    ''' conversion plus two text names. Existing files keep their meaning only if each member
    ''' keeps its number. Renumbering or reordering the members changes which order a stored
    ''' value selects.
    ''' </summary>
    Public Enum OrdineFattureAutomaticheEnum
        Amministratore_CodiceCliente = 0
        Amministratore_RagioneSocialeCliente = 1
        CodiceCliente = 2
        RagioneSocialeCliente = 3
        ' GenerazioneDaDdt
        NomeAmministratore_NomeCliente = Amministratore_CodiceCliente
        NomeAmministratore_RagioneSociale = Amministratore_RagioneSocialeCliente
    End Enum

#End Region


#Region "Classes Instances"
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    Private ReadOnly FunzioniFiles As New GestioneFiles
#End Region


#Region "Configurations Vars"
    Private _HasData As Boolean = False
    Private _IsLinguaModificata As Boolean = False
    ''' <summary>
    ''' DateAdd and Now run once when the instance is built, so until a stored value is read
    ''' this is 31 days before that moment.
    ''' </summary>
    Private _DataTestAggiornamenti As DateTime = DateAdd(DateInterval.Day, -31, Now)
    Private _LinguaUtente As String = String.Empty
    Private _GiornoFatturazione As String = String.Empty
    Private _Valuta As String = String.Empty
    Private _AliquotaIVA As Double = 0
    Private _Ritenuta As Double = 0
    Private _RitenutaFunzione As String = "-"
    ''' <summary>
    ''' Neither language branch of the defaults sets this, so 22 applies whenever no FORNITORI
    ''' RITENUTA row is read.
    ''' </summary>
    Private _Fornitori_Ritenuta As Double = 22
    Private _Fornitori_RitenutaFunzione As String = "-"

    Private _RitenutaApplicazione As String = "ANAGRAFICHE"
    Private _RitenutaTesto As String = String.Empty
    Private _ProFormaTesto As String = String.Empty

    Private _StampaPagamenti As Boolean = True

    Private _ImportiConIVA As Boolean
    Private _DecimaliArrotondamentoIVA As Integer
    Private _TipoArrotondamentoIVA As String = "CALCOLATO"

    Private _FattureNumerazioneProgressione As Integer = 0
    ''' <summary>
    ''' Stored and loaded as it is, tokens included. Nothing in this class replaces
    ''' &lt;&lt;K1&gt;&gt; or &lt;&lt;K2&gt;&gt;.
    ''' </summary>
    Private _FattureNumerazioneFormato As String = "<<K1>>/<<K2>>"

    Private _IvaApplicazione As String = "ANAGRAFICHE"
    Private _StampaCodiceCliente As Boolean = False
    Private _LogoFattura As String = String.Empty
    Private _LogoFatturaPdf As String = String.Empty
    Private _SfondoFattura As String = String.Empty

    Private _FatturaPiedeImmagine As String = String.Empty
    Private _ProformaPiedeImmagine As String = String.Empty
    Private _DdtPiedeImmagine As String = String.Empty
    Private _PreventivoPiedeImmagine As String = String.Empty

    Private _FatturaPiedeImmaginePdf As String = String.Empty

    Private _TimbroFirmaLogo As String = String.Empty
    Private _StampaMargineSX As Double = 0
    Private _StampaMargineTop As Double = 0
    Private _TestoInFattura As String = String.Empty
    Private _PiedeFattura As String = String.Empty
    ''' <summary>
    ''' The proforma, DDT and preventivo footers start as the &lt;&lt;FATTURA&gt;&gt; token
    ''' rather than empty text, as do Preventivo_Logo and Preventivo_Sfondo. The token is saved
    ''' and loaded unchanged.
    ''' </summary>
    Private _PiedeProforma As String = "<<FATTURA>>"
    Private _PiedeDdt As String = "<<FATTURA>>"
    Private _PiedeFatturaPdf As String = String.Empty
    Private _PiedePreventivo As String = "<<FATTURA>>"
    Private _PathFatture As String = String.Empty
    Private _PiedeFatturaFontName As String = "Arial"
    Private _PiedeProformaFontName As String = "Arial"
    Private _PiedeDdtFontName As String = "Arial"
    Private _PiedeFatturaPdfFontName As String = "Arial"
    Private _PiedePreventivoFontName As String = "Arial"
    ''' <summary>
    ''' Font sizes are kept as text, so Load reads them without parsing and an invalid size is
    ''' not caught here.
    ''' </summary>
    Private _PiedeFatturaFontSize As String = "11"
    Private _PiedeProformaFontSize As String = "11"
    Private _PiedeDdtFontSize As String = "11"
    Private _PiedeFatturaPdfFontSize As String = "11"
    Private _PiedePreventivoFontSize As String = "11"

    Private _PiedeFatturaAllineamento As Integer = 0
    Private _PiedeProformaAllineamento As Integer = 0
    Private _PiedePreventivoAllineamento As Integer = 0
    Private _PiedeDdtAllineamento As Integer = 0
    Private _PiedeFatturaPdfAllineamento As Integer = 0

    Private _DicituraIvaStandard As String = String.Empty
    Private _DicituraIvaStandardFontName As String = "Arial"
    Private _DicituraIvaStandardFontSize As String = "11"

    Private _DicituraPagamentoStandard As String = String.Empty
    Private _DicituraPagamentoStandardFontName As String = "Lucida Console"
    Private _DicituraPagamentoStandardFontSize As String = "11"

    ''' <summary>
    ''' Colours are kept as text and passed through Load and Save unchanged. Nothing here checks
    ''' that they are numeric. The two PAGAMENTI COLORE fields follow the same rule.
    ''' </summary>
    Private _Documenti_BordiColore As String = "-8355712"
    Private _AliquotaIRES As Double = 10
    Private _FatturaHasStampaRiferimento As Boolean = False
    Private _FatturaStampaRiferimentoText As String = "Alla C.A.:"

    Private _OrdineFattureAutomatiche As OrdineFattureAutomaticheEnum = OrdineFattureAutomaticheEnum.Amministratore_CodiceCliente

    Private _TipoEmissioneFattureDaDDT As Integer = 0

    Private _RicercaAvanzata_RiferimentoShow As Boolean = False
    Private _GestionePagamentiClienti_RiferimentoShow As Boolean = False

    ''' <summary>
    ''' Stored and loaded as a plain Integer. Values outside RegimeFiscaleEnum are accepted by
    ''' Integer.Parse without a range check.
    ''' </summary>
    Private _RegimeFiscale As Integer = 0 'Normale
    Private _RegimeFiscaleTesto As String = String.Empty

    Private _ImpostaBollo As Double = 0
    ''' <summary>
    ''' Loaded with Double.Parse like ImpostaBollo, and also not set by either language branch
    ''' of the defaults.
    ''' </summary>
    Private _ImpostaBolloOltre As Double = -1
    Private _ImpostaBolloDicitura As String = String.Empty
    Private _StampaIntestazioneInFattura As Boolean = True
    ''' <summary>
    ''' No initializer, so this is 0 until Load reads COPIE FATTURA or the default branch sets
    ''' 2. DecimaliArrotondamentoIVA behaves the same way.
    ''' </summary>
    Private _CopieFattura As Integer
    Private _CopieProforma As Integer = 2
    Private _ProformaStampaSoloTotale As Boolean = True
    Private _PercorsoBackup As String = String.Empty
    ''' <summary>
    ''' Without a LAST BACKUP row, or with one that fails to parse, this stays at the time the
    ''' instance was created.
    ''' </summary>
    Private _DataUltimoBackup As DateTime = DateTime.Now
    Private _NumerazioneSeparataNoteAccredito As Boolean = False
    Private _MailFattureOggetto As String = String.Empty
    Private _MailFattureCorpo As String = String.Empty
    Private _MailFattureHasConfermaLettura As Boolean = False

    Private _ScreenSize As String = String.Empty
    Private _EmailWaitingTime As Integer = 1
    Private _SendingEmailSorting As Integer = 0

    Private _EstrattoContoClienti_Template As String = "EstrattoConto.doc"
    Private _EstrattoContoClienti_ClientiID As String = String.Empty
    Private _EstrattoContoClienti_SavingPath As String = String.Empty

    Private _Certificazioni_Template As String = "CertificazioneSostitutoImposta.doc"
    Private _Certificazioni_ClientiID As String = String.Empty
    Private _Certificazioni_SavingPath As String = String.Empty
    Private _Certificazioni_TipoArchivio As Integer = 0

    Private _Certificazioni_AttoNotorieta_Template As String = "AttoNotorieta.doc"
    Private _Certificazioni_AttoNotorieta_ClientiID As String = String.Empty

    ''' <summary>
    ''' Not written by Save nor read by Load, so this starts as RagioneSociale for each new
    ''' instance.
    ''' </summary>
    Private _Certificazioni_ClientiSorting As String = "RagioneSociale"

    Private _Preventivo_Path As String = String.Empty
    Private _Preventivo_Template As String = "Preventivo (modello 1).doc"
    Private _Preventivo_Logo As String = "<<FATTURA>>"
    Private _Preventivo_Sfondo As String = "<<FATTURA>>"
    Private _Preventivo_StampaIntestazione As Boolean = False

    Private _DipendentiTesserino_Template As String = "TesserinoRiconoscimento (dipendenti-appalto).doc"

    Private _DocumentoIntestazionePosizione As String = "DX"
    Private _ProFormaTestoSuFattura As String = "Riferimento Proforma n. <<K1>> del <<K2>>"
    Private _RicercaClienteSort As String = String.Empty
    Private _RicercaClienteTipo As RicercaTipoEnum = RicercaTipoEnum.Contiene
    Private _StampaFatturatoSort As String = String.Empty

    Private _RicercaAmministratoreSort As String = "Descrizione"
    Private _RicercaAmministratoreTipo As RicercaTipoEnum = RicercaTipoEnum.Contiene

    Private _RicercaFornitoreSort As String = "RagioneSociale"
    Private _RicercaPreventivoTipo As RicercaTipoEnum = RicercaTipoEnum.Contiene
    Private _RicercaPreventivoSort As String = "RagioneSociale"

    Private _RicercaFornitoreTipo As RicercaTipoEnum = RicercaTipoEnum.Contiene

    Private _RicercaDipendenteSort As String = "Cognome"
    Private _RicercaDipendenteTipo As RicercaTipoEnum = RicercaTipoEnum.Contiene

    Private _PagamentiColoreTesto As String = "-16777216"
    Private _PagamentiColoreSfondo As String = "-1"

    Private _ClientiGestioneMultiArchivio As Boolean = False
    ''' <summary>
    ''' Not written by Save nor read by Load, so the selected archive resets to "*" for each new
    ''' instance.
    ''' </summary>
    Private _ClientiGestioneMultiArchivio_ArchivioSelecetd As String = "*"

    Private _ClientiVisualizzaSituazionePagamenti As Boolean = False
    Private _ClientiVisualizzaSituazionePagamentiPerMesi As Integer = 36

    Private _FattureNumerazioneSeparata As Boolean = False
    Private _RegistroFatture_Template As String = "RegistroFatture.doc"
    Private _GestionePagamentiClienti_Sort As String = "DATA SCADENZA + DATA FATTURA"
    Private _GestionePagamentiClienti_TipoDocumento As String = "ALL"
    Private _GestionePagamentiClienti_ShowPagati As Boolean = False

    Private _InviaFattureHasCorpoHtml As Boolean = False
    Private _HasGestioneImpiantiAntenne As Boolean = False

    Private _HasDoneAggiornamentoArchiviToRel_9_7 As Boolean = False
    Private _HasDoneAggiornamentoArchivioAmministratoriToRel_9_7 As Boolean = False
    Private _HasDoneAggiornamentoArchivioPreventiviToRel_9_7 As Boolean = False

    Private _ClientiPagamentiOrange As Integer = 20

    Private _Fattura_Pagamenti_StampaSituazione As Boolean = False
    Private _Fattura_Pagamenti_DicituraSituazioneOK As String = "Tutte le fatture precedenti risultano pagate"
    Private _Fattura_Pagamenti_GiorniInsoluti As Integer = 10
    Private _Fattura_Pagamenti_DicituraSituazioneInsoluti As String = "Risultano ancora da pagare fatture precedenti"
#End Region


#Region "Load"
    ''' <summary>
    ''' Applies only the five user keys. Any other code in the user file is ignored here,
    ''' although the whole file is what becomes the shared file when seeding happens in Load.
    ''' </summary>
    Private Sub Load_UserConfig()
        ' The folder path and file name are joined by plain concatenation, so PercorsoFilesXML
        ' must end with a directory separator. ConfigurazioniSoftware starts as Nothing and
        ' must be assigned before this runs.
        Dim sPath As String = ConfigurazioniSoftware.PercorsoFilesXML + "Parametri.xml"

        If FunzioniFiles.File.TestaEsistenza(sPath) Then
            Dim dtParametri As New DataTable
            With dtParametri.Columns
                ' The table is new, so the two columns are always added. Their names must
                ' match the "Codice" and "Valore" columns Save writes, because rows are read
                ' by those names.
                If .Count = 0 Then
                    .Add("Codice", GetType(String))
                    .Add("Valore", GetType(String))
                End If
            End With

            Dim dtsParametri As New List(Of DataTable)
            dtsParametri.Add(dtParametri)
            ConfigurazioniSoftware.FastOpenXml(dtsParametri, sPath)

            ' Rows are applied in file order, so when a code appears twice the last row wins.
            ' Codes not listed in the Select Case are ignored.
            For Each RWParam As System.Data.DataRow In dtParametri.Rows
                Select Case RWParam.Item("Codice").ToString
                    Case "LINGUA"
                        ' Uppercased on read so the stored language matches the
                        ' ITALIANO/ENGLISH form the defaults use. The same is done for LINGUA
                        ' in the shared file.
                        LinguaUtente = RWParam.Item("Valore").ToString.ToUpper
                    Case "PATH FATTURE"
                        PathFatture = RWParam.Item("Valore").ToString
                    Case "PERCORSO BACKUP"
                        PercorsoBackup = RWParam.Item("Valore").ToString
                    Case "FTP ARCHIVI"
                        FtpArchivi = RWParam.Item("Valore").ToString
                    Case "SCREEN SIZE"
                        ScreenSize = RWParam.Item("Valore").ToString
                    Case "DATA TEST AGGIORNAMENTI"
                        Try
                            Dim myDate As String = RWParam.Item("Valore").ToString
                            ' Fixed positions of a dd-MM-yyyy text: characters 0-1 are the
                            ' day, 3-4 the month, and 6 to the end the year. The separators
                            ' are skipped, not checked. A value shorter than 7 characters,
                            ' with non-digits, or naming an impossible date throws, and the
                            ' Catch swallows it. DataTestAggiornamenti then keeps its prior
                            ' value, which before any load is 31 days before the instance was
                            ' created.
                            Dim myDateTime As New DateTime(Integer.Parse(myDate.Substring(6)), Integer.Parse(myDate.Substring(3, 2)), Integer.Parse(myDate.Substring(0, 2)), New System.Globalization.GregorianCalendar)
                            DataTestAggiornamenti = myDateTime
                        Catch ex As Exception
                        End Try
                End Select
            Next
        Else
            ' With no user file, the language comes from the current culture's NativeName. It
            ' is compared case-insensitively on its first eight characters: a name starting
            ' with "italiano" gives ITALIANO, and anything else gives ENGLISH.
            LinguaUtente = System.Globalization.CultureInfo.CurrentCulture.NativeName
            If LinguaUtente.ToUpper.StartsWith("ITALIANO", StringComparison.Ordinal) Then
                LinguaUtente = "ITALIANO"
            Else
                LinguaUtente = "ENGLISH"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Must be assigned before Load or Save. Both use it for the two folder paths, and the
    ''' default branch of Load also reads the application name through it.
    ''' </summary>
    Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property
    ''' <summary>
    ''' Order matters: user file first, then seeding of the shared file from it if the shared
    ''' file is missing, then the shared file, whose values win for keys present in both. With
    ''' neither file, language-specific defaults are applied and HasData ends False.
    ''' </summary>
    Sub Load()

        ' The user file is read first and the shared file second. For keys that can appear in
        ' both (LINGUA, PATH FATTURE, PERCORSO BACKUP, SCREEN SIZE, DATA TEST AGGIORNAMENTI),
        ' the value from the shared file is the one that stays. Save never writes these five
        ' keys to the shared file, so they are only there when that file was seeded from a
        ' user file below.
        Load_UserConfig()

        ' The shared file has the same name as the user file and is told apart only by its
        ' folder. PercorsoFilesDB and PercorsoFilesXML must therefore name different folders.
        ' If they were the same, Save would write the shared table straight over the user file
        ' it has just written, and the five user keys would be lost.
        Dim sPath As String = ConfigurazioniSoftware.PercorsoFilesDB + "Parametri.xml"
        ' One-time seeding. When the shared file is missing but a user file exists, the user
        ' file is copied into place. The new shared file then holds only the user keys, and
        ' every other setting keeps its field initializer until the first Save. Because a user
        ' file is always copied when present, the Else branch at the end of Load runs only
        ' when neither file exists.
        If Not FunzioniFiles.File.TestaEsistenza(sPath) Then
            If FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesXML + "Parametri.xml") Then
                ' The folder is created before copying because File.Copy throws
                ' DirectoryNotFoundException when the target folder is missing.
                FunzioniFiles.Directory.Create(ConfigurazioniSoftware.PercorsoFilesDB)
                ' Copy is called without the overwrite flag. This holds only because the
                ' destination was tested as absent just above. An exception here escapes Load
                ' before any shared setting is applied.
                System.IO.File.Copy(ConfigurazioniSoftware.PercorsoFilesXML + "Parametri.xml", sPath)
            End If
        End If



        If FunzioniFiles.File.TestaEsistenza(sPath) Then
            Dim dtParametri As New DataTable
            With dtParametri.Columns
                If .Count = 0 Then
                    .Add("Codice", GetType(String))
                    .Add("Valore", GetType(String))
                End If
            End With

            Dim dtsParametri As New List(Of DataTable)
            dtsParametri.Add(dtParametri)
            ConfigurazioniSoftware.FastOpenXml(dtsParametri, sPath)

            ' Rows are applied in file order, so a duplicated code takes its last value. Codes
            ' not listed are ignored, and codes missing from the file leave the field at its
            ' initializer or at what Load_UserConfig set. The Double, Integer and Boolean
            ' parses have no Catch. One unparsable value therefore throws out of Load, the
            ' rows after it are not applied, and HasData is not set.
            For Each RWParam As System.Data.DataRow In dtParametri.Rows
                Select Case RWParam.Item("Codice").ToString
                    Case "LINGUA"
                        LinguaUtente = RWParam.Item("Valore").ToString.ToUpper
                    Case "GIORNO FATTURAZIONE"
                        GiornoFatturazione = RWParam.Item("Valore").ToString
                    Case "VALUTA"
                        Valuta = RWParam.Item("Valore").ToString
                    Case "ALIQUOTA IVA"
                        ' Double.Parse uses the current culture's decimal and group
                        ' separators. A value written under a culture with different
                        ' separators can fail or read as a different number. For example,
                        ' "22.5" read where the comma is the decimal mark gives 225.
                        AliquotaIVA = Double.Parse(RWParam.Item("Valore"))
                    Case "IMPORTI CON IVA"
                        ' Boolean.Parse accepts only "True" or "False" in any letter case,
                        ' with surrounding white space allowed. An empty Valore or "1" throws
                        ' and stops Load. The same holds for every Boolean key below.
                        ImportiConIVA = Boolean.Parse(RWParam.Item("Valore"))
                    Case "DECIMALI ARROTONDAMENTO IVA"
                        DecimaliArrotondamentoIVA = Integer.Parse(RWParam.Item("Valore"))
                    Case "TIPO ARROTONDAMENTO IVA"
                        TipoArrotondamentoIVA = RWParam.Item("Valore").ToString

                    Case "IVA APPLICAZIONE"
                        IvaApplicazione = RWParam.Item("Valore").ToString

                    Case "RITENUTA"
                        Ritenuta = Double.Parse(RWParam.Item("Valore"))

                    Case "RITENUTA FUNZIONE"
                        RitenutaFunzione = RWParam.Item("Valore").ToString
                    Case "RITENUTA APPLICAZIONE"
                        RitenutaApplicazione = RWParam.Item("Valore").ToString
                    Case "RITENUTA TESTO"
                        RitenutaTesto = RWParam.Item("Valore").ToString

                    Case "FORNITORI RITENUTA"
                        Fornitori_Ritenuta = Double.Parse(RWParam.Item("Valore"))
                    Case "FORNITORI RITENUTA FUNZIONE"
                        Fornitori_RitenutaFunzione = RWParam.Item("Valore").ToString

                    Case "PROFORMA TESTO"
                        ProFormaTesto = RWParam.Item("Valore").ToString

                    Case "STAMPA PAGAMENTI SU DOCUMENTI"
                        StampaPagamenti = Boolean.Parse(RWParam.Item("Valore"))

                    Case "STAMPA CODICE CLIENTE SU DOCUMENTI"
                        StampaCodiceCliente = Boolean.Parse(RWParam.Item("Valore"))
                    Case "LOGO FATTURA"
                        LogoFattura = RWParam.Item("Valore").ToString
                    Case "LOGO FATTURA PDF"
                        LogoFatturaPdf = RWParam.Item("Valore").ToString
                    Case "SFONDO FATTURA"
                        SfondoFattura = RWParam.Item("Valore").ToString
                    Case "TIMBRO FIRMA LOGO"
                        TimbroFirmaLogo = RWParam.Item("Valore").ToString


                    Case "FATTURA PIEDE IMMAGINE"
                        FatturaPiedeImmagine = RWParam.Item("Valore").ToString
                    Case "PROFORMA PIEDE IMMAGINE"
                        ProformaPiedeImmagine = RWParam.Item("Valore").ToString
                    Case "DDT PIEDE IMMAGINE"
                        DdtPiedeImmagine = RWParam.Item("Valore").ToString
                    Case "PREVENTIVO PIEDE IMMAGINE"
                        PreventivoPiedeImmagine = RWParam.Item("Valore").ToString

                    Case "FATTURA PIEDE IMMAGINE PDF"
                        FatturaPiedeImmaginePdf = RWParam.Item("Valore").ToString


                    Case "STAMPA MARGINE SX"
                        StampaMargineSX = Double.Parse(RWParam.Item("Valore").ToString)
                    Case "STAMPA MARGINE TOP"
                        StampaMargineTop = Double.Parse(RWParam.Item("Valore").ToString)
                    Case "TESTO IN FATTURA"
                        TestoInFattura = RWParam.Item("Valore").ToString
                    Case "PATH FATTURE"
                        PathFatture = RWParam.Item("Valore").ToString

                    Case "PIEDE FATTURA"
                        PiedeFattura = RWParam.Item("Valore").ToString
                    Case "PIEDE PROFORMA"
                        PiedeProforma = RWParam.Item("Valore").ToString
                    Case "PIEDE DDT"
                        PiedeDdt = RWParam.Item("Valore").ToString
                    Case "PIEDE FATTURA PDF"
                        PiedeFatturaPdf = RWParam.Item("Valore").ToString
                    Case "PIEDE PREVENTIVO"
                        PiedePreventivo = RWParam.Item("Valore").ToString

                    Case "PIEDE FATTURA FONT NAME"
                        PiedeFatturaFontName = RWParam.Item("Valore").ToString
                    Case "PIEDE PROFORMA FONT NAME"
                        PiedeProformaFontName = RWParam.Item("Valore").ToString
                    Case "PIEDE DDT FONT NAME"
                        PiedeDdtFontName = RWParam.Item("Valore").ToString
                    Case "PIEDE FATTURA PDF FONT NAME"
                        PiedeFatturaPdfFontName = RWParam.Item("Valore").ToString
                    Case "PIEDE PREVENTIVO FONT NAME"
                        PiedePreventivoFontName = RWParam.Item("Valore").ToString

                    Case "PIEDE FATTURA FONT SIZE"
                        PiedeFatturaFontSize = RWParam.Item("Valore").ToString
                    Case "PIEDE PROFORMA FONT SIZE"
                        PiedeProformaFontSize = RWParam.Item("Valore").ToString
                    Case "PIEDE DDT FONT SIZE"
                        PiedeDdtFontSize = RWParam.Item("Valore").ToString
                    Case "PIEDE FATTURA PDF FONT SIZE"
                        PiedeFatturaPdfFontSize = RWParam.Item("Valore").ToString
                    Case "PIEDE PREVENTIVO FONT SIZE"
                        PiedePreventivoFontSize = RWParam.Item("Valore").ToString

                    Case "PIEDE FATTURA ALLINEAMENTO"
                        PiedeFatturaAllineamento = Integer.Parse(RWParam.Item("Valore"))
                    Case "PIEDE PROFORMA ALLINEAMENTO"
                        PiedeProformaAllineamento = Integer.Parse(RWParam.Item("Valore"))
                    Case "PIEDE DDT ALLINEAMENTO"
                        PiedeDdtAllineamento = Integer.Parse(RWParam.Item("Valore"))
                    Case "PIEDE FATTURA PDF ALLINEAMENTO"
                        PiedeFatturaPdfAllineamento = Integer.Parse(RWParam.Item("Valore"))
                    Case "PIEDE PREVENTIVO ALLINEAMENTO"
                        PiedePreventivoAllineamento = Integer.Parse(RWParam.Item("Valore"))

                    Case "DICITURA IVA STANDARD"
                        DicituraIvaStandard = RWParam.Item("Valore").ToString
                    Case "DICITURA IVA STANDARD FONT NAME"
                        DicituraIvaStandardFontName = RWParam.Item("Valore").ToString
                    Case "DICITURA IVA STANDARD FONT SIZE"
                        DicituraIvaStandardFontSize = RWParam.Item("Valore").ToString

                    Case "GESTIONE PAGAMENTI CLIENTI RIFERIMENTO SHOW"
                        GestionePagamentiClienti_RiferimentoShow = Boolean.Parse(RWParam.Item("Valore"))

                    Case "RICERCA AVANZATA FATTURE RIFERIMENTO SHOW"
                        RicercaAvanzata_RiferimentoShow = Boolean.Parse(RWParam.Item("Valore"))

                    Case "REGIME FISCALE"
                        RegimeFiscale = Integer.Parse(RWParam.Item("Valore"))
                    Case "REGIME FISCALE TESTO"
                        RegimeFiscaleTesto = RWParam.Item("Valore").ToString
                    Case "ORDINE FATTURE AUTOMATICHE"
                        ' The text names CODICE_CLIENTE and RAGIONESOCIALE_CLIENTE are matched
                        ' by hand. Any other value goes through Visual Basic's implicit
                        ' conversion from the stored string to the enum. That conversion
                        ' accepts the plain number Save writes, so "3" gives
                        ' RagioneSocialeCliente and "0" gives Amministratore_CodiceCliente.
                        ' Other text throws InvalidCastException and ends Load at this row.
                        If RWParam.Item("Valore").ToString = "CODICE_CLIENTE" Then
                            OrdineFattureAutomatiche = OrdineFattureAutomaticheEnum.CodiceCliente
                        ElseIf RWParam.Item("Valore").ToString = "RAGIONESOCIALE_CLIENTE" Then
                            OrdineFattureAutomatiche = OrdineFattureAutomaticheEnum.RagioneSocialeCliente
                        Else
                            OrdineFattureAutomatiche = RWParam.Item("Valore")
                        End If

                    Case "FATTURE DA DDT TIPO EMISSIONE"
                        TipoEmissioneFattureDaDDT = Integer.Parse(RWParam.Item("Valore"))

                    Case "FATTURE NUMERAZIONE PROGRESSIONE"
                        FattureNumerazioneProgressione = Integer.Parse(RWParam.Item("Valore"))
                    Case "FATTURE NUMERAZIONE FORMATO"
                        FattureNumerazioneFormato = RWParam.Item("Valore").ToString

                    Case "STAMPA INTESTAZIONE IN FATTURA"
                        StampaIntestazioneInFattura = Boolean.Parse(RWParam.Item("Valore"))
                    Case "COPIE FATTURA"
                        CopieFattura = Integer.Parse(RWParam.Item("Valore"))
                    Case "COPIE PROFORMA"
                        CopieProforma = Integer.Parse(RWParam.Item("Valore"))
                    Case "PROFORMA STAMPA SOLO TOTALE"
                        ProformaStampaSoloTotale = Boolean.Parse(RWParam.Item("Valore"))

                    Case "EMAIL WAITING TIME"
                        EmailWaitingTime = Integer.Parse(RWParam.Item("Valore"))
                    Case "SENDING EMAIL SORTING"
                        SendingEmailSorting = Integer.Parse(RWParam.Item("Valore"))

                    Case "PROFORMA TESTO SU FATTURA"
                        ProFormaTestoSuFattura = RWParam.Item("Valore").ToString

                    Case "RICERCA CLIENTE SORT"
                        RicercaClienteSort = RWParam.Item("Valore").ToString
                    Case "RICERCA CLIENTE TIPO"
                        ' Like ORDINE FATTURE AUTOMATICHE, the stored text is converted to
                        ' RicercaTipoEnum implicitly. The Integer Save writes with CInt reads
                        ' back correctly, while any other text throws and stops Load at this
                        ' row. The same holds for the amministratore, fornitore, preventivo
                        ' and dipendente TIPO keys below.
                        RicercaClienteTipo = RWParam.Item("Valore")
                    Case "RICERCA AMMINISTRATORE SORT"
                        RicercaAmministratoreSort = RWParam.Item("Valore").ToString
                    Case "RICERCA AMMINISTRATORE TIPO"
                        RicercaAmministratoreTipo = RWParam.Item("Valore")

                    Case "RICERCA FORNITORE SORT"
                        RicercaFornitoreSort = RWParam.Item("Valore").ToString
                    Case "RICERCA FORNITORE TIPO"
                        RicercaFornitoreTipo = RWParam.Item("Valore")

                    Case "RICERCA PREVENTIVO SORT"
                        RicercaPreventivoSort = RWParam.Item("Valore").ToString
                    Case "RICERCA PREVENTIVO TIPO"
                        RicercaPreventivoTipo = RWParam.Item("Valore")



                    Case "RICERCA DIPENDENTE SORT"
                        RicercaDipendenteSort = RWParam.Item("Valore").ToString
                    Case "RICERCA DIPENDENTE TIPO"
                        RicercaDipendenteTipo = RWParam.Item("Valore")

                    Case "STAMPA FATTURATO SORT"
                        StampaFatturatoSort = RWParam.Item("Valore").ToString

                    Case "DICITURA PAGAMENTO STANDARD"
                        DicituraPagamentoStandard = RWParam.Item("Valore").ToString
                    Case "DICITURA PAGAMENTO STANDARD FONT NAME"
                        DicituraPagamentoStandardFontName = RWParam.Item("Valore").ToString
                    Case "DICITURA PAGAMENTO STANDARD FONT SIZE"
                        DicituraPagamentoStandardFontSize = RWParam.Item("Valore").ToString

                    Case "STAMPA RIFERIMENTO SU DOCUMENTI"
                        FatturaHasStampaRiferimento = Boolean.Parse(RWParam.Item("Valore"))
                    Case "TESTO RIFERIMENTO SU DOCUMENTI"
                        FatturaStampaRiferimentoText = RWParam.Item("Valore").ToString

                    Case "FATTURA PAGAMENTI DICITURA OK"
                        Fattura_Pagamenti_DicituraSituazioneOK = RWParam.Item("Valore").ToString
                    Case "FATTURA PAGAMENTI GIORNI INSOLUTI"
                        Fattura_Pagamenti_GiorniInsoluti = Integer.Parse(RWParam.Item("Valore"))
                    Case "FATTURA PAGAMENTI DICITURA INSOLUTI"
                        Fattura_Pagamenti_DicituraSituazioneInsoluti = RWParam.Item("Valore").ToString
                    Case "FATTURA PAGAMENTI STAMPA SITUAZIONE"
                        Fattura_Pagamenti_StampaSituazione = Boolean.Parse(RWParam.Item("Valore"))

                    Case "IMPOSTA BOLLO"
                        ImpostaBollo = Double.Parse(RWParam.Item("Valore"))
                    Case "IMPOSTA BOLLO OLTRE"
                        ImpostaBolloOltre = Double.Parse(RWParam.Item("Valore"))
                    Case "IMPOSTA BOLLO DICITURA"
                        ImpostaBolloDicitura = RWParam.Item("Valore").ToString
                    Case "PERCORSO BACKUP"
                        PercorsoBackup = RWParam.Item("Valore").ToString
                    Case "LAST BACKUP"
                        Try
                            Dim myDate As String = RWParam.Item("Valore").ToString
                            ' Same fixed-position parse as DATA TEST AGGIORNAMENTI. On bad
                            ' text DataUltimoBackup keeps its prior value, which before any
                            ' load is the time the instance was created.
                            Dim myDateTime As New DateTime(Integer.Parse(myDate.Substring(6)), Integer.Parse(myDate.Substring(3, 2)), Integer.Parse(myDate.Substring(0, 2)), New System.Globalization.GregorianCalendar)
                            DataUltimoBackup = myDateTime
                        Catch ex As Exception
                        End Try

                    Case "NUMERAZIONE SEPARATA NOTE ACCREDITO"
                        NumerazioneSeparataNoteAccredito = Boolean.Parse(RWParam.Item("Valore"))
                    Case "MAIL FATTURE OGGETTO"
                        MailFattureOggetto = RWParam.Item("Valore").ToString
                    Case "MAIL FATTURE CORPO"
                        MailFattureCorpo = RWParam.Item("Valore").ToString
                    Case "MAIL FATTURE HAS CONFERMA LETTURA"
                        MailFattureHasConfermaLettura = Boolean.Parse(RWParam.Item("Valore"))

                    Case "ESTRATTO CONTO CLIENTI TEMPLATE"
                        ' Only the file name is kept, so any folder stored with this template
                        ' is dropped. The other template keys keep whatever path text was
                        ' saved.
                        EstrattoContoClienti_Template = System.IO.Path.GetFileName(RWParam.Item("Valore").ToString)
                    Case "ESTRATTO CONTO CLIENTI CLIENTI_ID"
                        EstrattoContoClienti_ClientiID = RWParam.Item("Valore").ToString
                    Case "ESTRATTO CONTO CLIENTI SAVING PATH"
                        EstrattoContoClienti_SavingPath = RWParam.Item("Valore").ToString

                    Case "CERTIFICAZIONI TEMPLATE"
                        Certificazioni_Template = RWParam.Item("Valore").ToString
                    Case "CERTIFICAZIONI CLIENTI_ID"
                        Certificazioni_ClientiID = RWParam.Item("Valore").ToString
                    Case "CERTIFICAZIONI SAVING PATH"
                        Certificazioni_SavingPath = RWParam.Item("Valore").ToString
                    Case "CERTIFICAZIONI TIPO ARCHIVIO"
                        Certificazioni_TipoArchivio = Integer.Parse(RWParam.Item("Valore").ToString)

                    Case "CERTIFICAZIONI ATTO NOTORIETA TEMPLATE"
                        Certificazioni_AttoNotorieta_Template = RWParam.Item("Valore").ToString
                    Case "CERTIFICAZIONI ATTO NOTORIETA CLIENTI_ID"
                        Certificazioni_AttoNotorieta_ClientiID = RWParam.Item("Valore").ToString

                    Case "PREVENTIVO PATH"
                        Preventivo_Path = RWParam.Item("Valore").ToString
                    Case "PREVENTIVO TEMPLATE"
                        Preventivo_Template = RWParam.Item("Valore").ToString
                    Case "PREVENTIVO LOGO"
                        Preventivo_Logo = RWParam.Item("Valore").ToString
                    Case "PREVENTIVO SFONDO"
                        Preventivo_Sfondo = RWParam.Item("Valore").ToString
                    Case "PREVENTIVO STAMPA INTESTAZIONE"
                        Preventivo_StampaIntestazione = Boolean.Parse(RWParam.Item("Valore"))

                    Case "DIPENDENTI TESSERINO TEMPLATE"
                        DipendentiTesserino_Template = RWParam.Item("Valore").ToString

                    Case "DOCUMENTO INTESTAZIONE POSIZIONE"
                        DocumentoIntestazionePosizione = RWParam.Item("Valore").ToString

                    Case "DOCUMENTI BORDI COLORE"
                        Documenti_BordiColore = RWParam.Item("Valore").ToString
                    Case "ALIQUOTA IRES"
                        AliquotaIRES = Double.Parse(RWParam.Item("Valore"))
                    Case "PAGAMENTI COLORE TESTO"
                        PagamentiColoreTesto = RWParam.Item("Valore").ToString
                    Case "PAGAMENTI COLORE SFONDO"
                        PagamentiColoreSfondo = RWParam.Item("Valore").ToString

                    Case "CLIENTI GESTIONE MULTI ARCHIVIO"
                        ClientiGestioneMultiArchivio = Boolean.Parse(RWParam.Item("Valore"))
                    Case "CLIENTI VISUALIZZA SITUAZIONE PAGAMENTI"
                        ClientiVisualizzaSituazionePagamenti = Boolean.Parse(RWParam.Item("Valore"))
                    Case "CLIENTI VISUALIZZA SITUAZIONE PAGAMENTI PER MESI"
                        ClientiVisualizzaSituazionePagamentiPerMesi = Integer.Parse(RWParam.Item("Valore"))
                    Case "CLIENTI PAGAMENTI ORANGE"
                        ClientiPagamentiOrange = Integer.Parse(RWParam.Item("Valore"))

                    Case "FATTURE NUMERAZIONE SEPARATA"
                        FattureNumerazioneSeparata = Boolean.Parse(RWParam.Item("Valore"))

                    Case "REGISTRO FATTURE TEMPLATE"
                        RegistroFatture_Template = RWParam.Item("Valore").ToString

                    Case "GESTIONE PAGAMENTI CLIENTI SHOW PAGATI"
                        GestionePagamentiClienti_ShowPagati = Boolean.Parse(RWParam.Item("Valore"))

                    Case "GESTIONE PAGAMENTI CLIENTI TIPO DOCUMENTO"
                        GestionePagamentiClienti_TipoDocumento = RWParam.Item("Valore").ToString
                    Case "GESTIONE PAGAMENTI CLIENTI SORT"
                        GestionePagamentiClienti_Sort = RWParam.Item("Valore").ToString

                    Case "INVIA FATTURE HAS CORPO HTML"
                        InviaFattureHasCorpoHtml = Boolean.Parse(RWParam.Item("Valore"))


                    Case "HAS GESTIONE IMPIANTI ANTENNE"
                        HasGestioneImpiantiAntenne = Boolean.Parse(RWParam.Item("Valore"))

                    Case "HAS UPDATES FILES TO REL 9.7"
                        HasDoneAggiornamentoArchiviToRel_9_7 = Boolean.Parse(RWParam.Item("Valore"))
                    Case "HAS UPDATES FILE AMMINISTRATORI TO REL 9.7"
                        HasDoneAggiornamentoArchivioAmministratoriToRel_9_7 = Boolean.Parse(RWParam.Item("Valore"))
                    Case "HAS UPDATES FILE PREVENTIVI TO REL 9.7"
                        HasDoneAggiornamentoArchivioPreventiviToRel_9_7 = Boolean.Parse(RWParam.Item("Valore"))
                    Case "SCREEN SIZE"
                        ScreenSize = RWParam.Item("Valore").ToString
                    Case "DATA TEST AGGIORNAMENTI"
                        Try
                            Dim myDate As String = RWParam.Item("Valore").ToString
                            Dim myDateTime As New DateTime(Integer.Parse(myDate.Substring(6)), Integer.Parse(myDate.Substring(3, 2)), Integer.Parse(myDate.Substring(0, 2)), New System.Globalization.GregorianCalendar)
                            DataTestAggiornamenti = myDateTime
                        Catch ex As Exception
                        End Try

                End Select
            Next
            ' Set only after every row has been applied. An exception from any parse above
            ' skips this, leaving HasData at its previous value.
            HasData = True

        Else
            ' Reached only when neither file exists, since an existing user file was copied
            ' into place above. The culture test matches the one in Load_UserConfig, so the
            ' language chosen there is repeated here before the matching defaults are set.
            ' HasData stays False, which tells these built-in defaults apart from loaded
            ' values.
            LinguaUtente = System.Globalization.CultureInfo.CurrentCulture.NativeName
            If LinguaUtente.ToUpper.StartsWith("ITALIANO", StringComparison.Ordinal) Then
                LinguaUtente = "ITALIANO"
                Valuta = "€"
                AliquotaIVA = 22
                ImportiConIVA = False
                ' Italian and English defaults differ in VAT (22 against 20), withholding rate
                ' (4 against 0) and the sign kept in RitenutaFunzione ("-" against "+").
                ' Fields not set in either branch keep their initializers, for example
                ' Fornitori_Ritenuta 22, CopieProforma 2 and TipoArrotondamentoIVA CALCOLATO.
                Ritenuta = 4
                RitenutaFunzione = "-"
                RitenutaTesto = "Ritenuta d'Acconto"
                ProFormaTesto = "Fattura Proforma n."
                ProFormaTestoSuFattura = "Riferimento Proforma n. <<K1>> del <<K2>>"
                ' Only the service wording in TestoInFattura depends on the application name.
                ' Both variants keep the <<K1>> token as it is, and the same split appears in
                ' the English branch.
                If ConfigurazioniSoftware.Constants.Application.NomeSoftware = "flin4work" Then
                    TestoInFattura = "Prestazione di Servizi del Mese di <<K1>>"
                Else
                    TestoInFattura = "Servizio di Pulizie del Mese di <<K1>>"
                End If
                DecimaliArrotondamentoIVA = 2
                CopieFattura = 2

                Fattura_Pagamenti_DicituraSituazioneOK = "Tutte le fatture precedenti risultano pagate"
                Fattura_Pagamenti_DicituraSituazioneInsoluti = "Risultano ancora da pagare fatture precedenti"

            Else
                LinguaUtente = "ENGLISH"
                Valuta = "€"
                AliquotaIVA = 20
                ImportiConIVA = False
                Ritenuta = 0
                RitenutaFunzione = "+"
                RitenutaTesto = "Added Tax"
                ProFormaTesto = "Proforma Invoice n."
                ProFormaTestoSuFattura = "Proforma Reference n. <<K1>> of <<K2>>"
                If ConfigurazioniSoftware.Constants.Application.NomeSoftware = "flin4work" Then
                    TestoInFattura = "Provision of Services for the Month of <<K1>>"
                Else
                    TestoInFattura = "Cleaning Service for the Month of <<K1>>"
                End If
                DecimaliArrotondamentoIVA = 2
                CopieFattura = 2

                Fattura_Pagamenti_DicituraSituazioneOK = "All previous invoices are paid"
                Fattura_Pagamenti_DicituraSituazioneInsoluti = "Previous invoices are NOT paid"
            End If
            ' Explicitly False so a previous True from an earlier Load or Save does not
            ' survive a fall-back to defaults.
            HasData = False
        End If
    End Sub

    ''' <summary>
    ''' Writes the five user keys to the XML folder, replacing the whole user file. Because
    ''' HasData becomes True after this write alone, a True value does not prove the shared file
    ''' exists.
    ''' </summary>
    Private Sub Save_UserConfig()
        Dim dsParams As New DataSet
        Dim dtParametri As New DataTable
        dtParametri.Columns.Add("Codice", GetType(String))
        dtParametri.Columns.Add("Valore", GetType(String))

        dtParametri.Rows.Add(New Object() {"LINGUA", LinguaUtente})

        dtParametri.Rows.Add(New Object() {"PATH FATTURE", PathFatture})

        ' Load reads this text at fixed positions: day at 0-1, month at 3-4, year from 6. Day
        ' and month must stay exactly two characters, with one separator between fields. A
        ' one-digit day would shift the month and year out of place, and the Catch in Load
        ' would then silently keep the old date. The year is written in full without padding.
        dtParametri.Rows.Add(New Object() {"DATA TEST AGGIORNAMENTI", FunzioniStringhe.Stringa_Destra("0" & DataTestAggiornamenti.Day, 2) & "-" & FunzioniStringhe.Stringa_Destra("0" & DataTestAggiornamenti.Month, 2) & "-" & DataTestAggiornamenti.Year})
        dtParametri.Rows.Add(New Object() {"PERCORSO BACKUP", PercorsoBackup})
        dtParametri.Rows.Add(New Object() {"FTP ARCHIVI", FtpArchivi})
        dtParametri.Rows.Add(New Object() {"SCREEN SIZE", ScreenSize})

        dsParams.Tables.Add(dtParametri)
        ' WriteSchema stores the Codice/Valore column definitions along with the rows, so the
        ' file describes its own table layout. The write replaces any existing file.
        dsParams.WriteXml(ConfigurazioniSoftware.PercorsoFilesXML + "Parametri.xml", XmlWriteMode.WriteSchema)
        dtParametri.Dispose()
        dsParams.Dispose()
        HasData = True
    End Sub

    ''' <summary>
    ''' Writes the user file first and the shared file second. If the first write throws, the
    ''' shared file is left as it was. The shared table leaves out LINGUA, PATH FATTURE,
    ''' PERCORSO BACKUP, SCREEN SIZE and DATA TEST AGGIORNAMENTI. As a result, the first Save
    ''' after seeding removes those keys from the shared file, and from then on Load keeps the
    ''' values from the user file.
    ''' </summary>
    Sub Save()

        Save_UserConfig()

        Dim dsParams As New DataSet
        Dim dtParametri As New DataTable
        dtParametri.Columns.Add("Codice", GetType(String))
        dtParametri.Columns.Add("Valore", GetType(String))

        dtParametri.Rows.Add(New Object() {"GIORNO FATTURAZIONE", GiornoFatturazione})
        dtParametri.Rows.Add(New Object() {"VALUTA", Valuta})
        ' Doubles, Integers and Booleans are passed as objects into the String column and
        ' stored as text. Load turns them back with Double.Parse, Integer.Parse and
        ' Boolean.Parse, so each key must keep the same type on both sides.
        dtParametri.Rows.Add(New Object() {"ALIQUOTA IVA", AliquotaIVA})
        dtParametri.Rows.Add(New Object() {"IMPORTI CON IVA", ImportiConIVA})
        dtParametri.Rows.Add(New Object() {"DECIMALI ARROTONDAMENTO IVA", DecimaliArrotondamentoIVA})
        dtParametri.Rows.Add(New Object() {"TIPO ARROTONDAMENTO IVA", TipoArrotondamentoIVA})


        dtParametri.Rows.Add(New Object() {"IVA APPLICAZIONE", IvaApplicazione})

        dtParametri.Rows.Add(New Object() {"RITENUTA", Ritenuta})

        dtParametri.Rows.Add(New Object() {"RITENUTA FUNZIONE", RitenutaFunzione})
        dtParametri.Rows.Add(New Object() {"RITENUTA APPLICAZIONE", RitenutaApplicazione})
        dtParametri.Rows.Add(New Object() {"FORNITORI RITENUTA", Fornitori_Ritenuta})
        dtParametri.Rows.Add(New Object() {"FORNITORI RITENUTA FUNZIONE", Fornitori_RitenutaFunzione})

        dtParametri.Rows.Add(New Object() {"RITENUTA TESTO", RitenutaTesto})

        dtParametri.Rows.Add(New Object() {"PROFORMA TESTO", ProFormaTesto})
        dtParametri.Rows.Add(New Object() {"PROFORMA TESTO SU FATTURA", ProFormaTestoSuFattura})

        dtParametri.Rows.Add(New Object() {"FATTURE NUMERAZIONE PROGRESSIONE", FattureNumerazioneProgressione})
        dtParametri.Rows.Add(New Object() {"FATTURE NUMERAZIONE FORMATO", FattureNumerazioneFormato})

        dtParametri.Rows.Add(New Object() {"FATTURE DA DDT TIPO EMISSIONE", TipoEmissioneFattureDaDDT.ToString})

        dtParametri.Rows.Add(New Object() {"LOGO FATTURA", LogoFattura})

        dtParametri.Rows.Add(New Object() {"LOGO FATTURA PDF", LogoFatturaPdf})

        dtParametri.Rows.Add(New Object() {"SFONDO FATTURA", SfondoFattura})
        dtParametri.Rows.Add(New Object() {"TIMBRO FIRMA LOGO", TimbroFirmaLogo})
        dtParametri.Rows.Add(New Object() {"FATTURA PIEDE IMMAGINE", FatturaPiedeImmagine})
        dtParametri.Rows.Add(New Object() {"PROFORMA PIEDE IMMAGINE", ProformaPiedeImmagine})
        dtParametri.Rows.Add(New Object() {"DDT PIEDE IMMAGINE", DdtPiedeImmagine})
        dtParametri.Rows.Add(New Object() {"PREVENTIVO PIEDE IMMAGINE", PreventivoPiedeImmagine})

        dtParametri.Rows.Add(New Object() {"FATTURA PIEDE IMMAGINE PDF", FatturaPiedeImmaginePdf})

        ' The margins are written with Double.ToString under the current culture and read back
        ' with the culture-dependent Double.Parse. The decimal mark in the file therefore
        ' follows the culture of the machine that last saved.
        dtParametri.Rows.Add(New Object() {"STAMPA MARGINE SX", StampaMargineSX.ToString})
        dtParametri.Rows.Add(New Object() {"STAMPA MARGINE TOP", StampaMargineTop.ToString})
        dtParametri.Rows.Add(New Object() {"TESTO IN FATTURA", TestoInFattura})
        dtParametri.Rows.Add(New Object() {"PIEDE FATTURA", PiedeFattura})
        dtParametri.Rows.Add(New Object() {"PIEDE PROFORMA", PiedeProforma})
        dtParametri.Rows.Add(New Object() {"PIEDE DDT", PiedeDdt})
        dtParametri.Rows.Add(New Object() {"PIEDE FATTURA PDF", PiedeFatturaPdf})
        dtParametri.Rows.Add(New Object() {"PIEDE PREVENTIVO", PiedePreventivo})

        dtParametri.Rows.Add(New Object() {"PIEDE FATTURA FONT NAME", PiedeFatturaFontName})
        dtParametri.Rows.Add(New Object() {"PIEDE PROFORMA FONT NAME", PiedeProformaFontName})
        dtParametri.Rows.Add(New Object() {"PIEDE DDT FONT NAME", PiedeDdtFontName})
        dtParametri.Rows.Add(New Object() {"PIEDE FATTURA PDF FONT NAME", PiedeFatturaPdfFontName})
        dtParametri.Rows.Add(New Object() {"PIEDE PREVENTIVO FONT NAME", PiedePreventivoFontName})

        dtParametri.Rows.Add(New Object() {"PIEDE FATTURA FONT SIZE", PiedeFatturaFontSize})
        dtParametri.Rows.Add(New Object() {"PIEDE PROFORMA FONT SIZE", PiedeProformaFontSize})
        dtParametri.Rows.Add(New Object() {"PIEDE DDT FONT SIZE", PiedeDdtFontSize})
        dtParametri.Rows.Add(New Object() {"PIEDE FATTURA PDF FONT SIZE", PiedeFatturaPdfFontSize})
        dtParametri.Rows.Add(New Object() {"PIEDE PREVENTIVO FONT SIZE", PiedePreventivoFontSize})

        dtParametri.Rows.Add(New Object() {"PIEDE FATTURA ALLINEAMENTO", PiedeFatturaAllineamento})
        dtParametri.Rows.Add(New Object() {"PIEDE PROFORMA ALLINEAMENTO", PiedeProformaAllineamento})
        dtParametri.Rows.Add(New Object() {"PIEDE DDT ALLINEAMENTO", PiedeDdtAllineamento})
        dtParametri.Rows.Add(New Object() {"PIEDE FATTURA PDF ALLINEAMENTO", PiedeFatturaPdfAllineamento})
        dtParametri.Rows.Add(New Object() {"PIEDE PREVENTIVO ALLINEAMENTO", PiedePreventivoAllineamento})

        dtParametri.Rows.Add(New Object() {"DICITURA IVA STANDARD", DicituraIvaStandard})
        dtParametri.Rows.Add(New Object() {"DICITURA IVA STANDARD FONT NAME", DicituraIvaStandardFontName})
        dtParametri.Rows.Add(New Object() {"DICITURA IVA STANDARD FONT SIZE", DicituraIvaStandardFontSize})

        dtParametri.Rows.Add(New Object() {"REGIME FISCALE", RegimeFiscale})
        dtParametri.Rows.Add(New Object() {"REGIME FISCALE TESTO", RegimeFiscaleTesto})

        ' Written as a number even though Load also recognises two text names. Only the
        ' numeric form is ever produced here.
        dtParametri.Rows.Add(New Object() {"ORDINE FATTURE AUTOMATICHE", CInt(OrdineFattureAutomatiche)})

        dtParametri.Rows.Add(New Object() {"STAMPA INTESTAZIONE IN FATTURA", StampaIntestazioneInFattura})
        dtParametri.Rows.Add(New Object() {"STAMPA CODICE CLIENTE SU DOCUMENTI", StampaCodiceCliente})

        dtParametri.Rows.Add(New Object() {"COPIE FATTURA", CopieFattura})
        dtParametri.Rows.Add(New Object() {"COPIE PROFORMA", CopieProforma})
        dtParametri.Rows.Add(New Object() {"PROFORMA STAMPA SOLO TOTALE", ProformaStampaSoloTotale})

        dtParametri.Rows.Add(New Object() {"STAMPA PAGAMENTI SU DOCUMENTI", StampaPagamenti})

        dtParametri.Rows.Add(New Object() {"IMPOSTA BOLLO", ImpostaBollo})
        dtParametri.Rows.Add(New Object() {"IMPOSTA BOLLO OLTRE", ImpostaBolloOltre})
        dtParametri.Rows.Add(New Object() {"IMPOSTA BOLLO DICITURA", ImpostaBolloDicitura})

        ' Same two-digit day and month layout that Load splits at fixed positions. LAST BACKUP
        ' is written only to the shared file.
        dtParametri.Rows.Add(New Object() {"LAST BACKUP", FunzioniStringhe.Stringa_Destra("0" & DataUltimoBackup.Day, 2) & "-" & FunzioniStringhe.Stringa_Destra("0" & DataUltimoBackup.Month, 2) & "-" & DataUltimoBackup.Year})
        dtParametri.Rows.Add(New Object() {"NUMERAZIONE SEPARATA NOTE ACCREDITO", NumerazioneSeparataNoteAccredito})

        dtParametri.Rows.Add(New Object() {"MAIL FATTURE OGGETTO", MailFattureOggetto})
        dtParametri.Rows.Add(New Object() {"MAIL FATTURE CORPO", MailFattureCorpo})
        dtParametri.Rows.Add(New Object() {"MAIL FATTURE HAS CONFERMA LETTURA", MailFattureHasConfermaLettura})

        dtParametri.Rows.Add(New Object() {"ESTRATTO CONTO CLIENTI TEMPLATE", EstrattoContoClienti_Template})
        dtParametri.Rows.Add(New Object() {"ESTRATTO CONTO CLIENTI CLIENTI_ID", EstrattoContoClienti_ClientiID})
        dtParametri.Rows.Add(New Object() {"ESTRATTO CONTO CLIENTI SAVING PATH", EstrattoContoClienti_SavingPath})

        dtParametri.Rows.Add(New Object() {"CERTIFICAZIONI TEMPLATE", Certificazioni_Template})
        dtParametri.Rows.Add(New Object() {"CERTIFICAZIONI CLIENTI_ID", Certificazioni_ClientiID})
        dtParametri.Rows.Add(New Object() {"CERTIFICAZIONI SAVING PATH", Certificazioni_SavingPath})
        dtParametri.Rows.Add(New Object() {"CERTIFICAZIONI TIPO ARCHIVIO", Certificazioni_TipoArchivio.ToString})

        dtParametri.Rows.Add(New Object() {"CERTIFICAZIONI ATTO NOTORIETA TEMPLATE", Certificazioni_AttoNotorieta_Template})
        dtParametri.Rows.Add(New Object() {"CERTIFICAZIONI ATTO NOTORIETA CLIENTI_ID", Certificazioni_AttoNotorieta_ClientiID})

        dtParametri.Rows.Add(New Object() {"PREVENTIVO PATH", Preventivo_Path})
        dtParametri.Rows.Add(New Object() {"PREVENTIVO TEMPLATE", Preventivo_Template})
        dtParametri.Rows.Add(New Object() {"PREVENTIVO LOGO", Preventivo_Logo})
        dtParametri.Rows.Add(New Object() {"PREVENTIVO SFONDO", Preventivo_Sfondo})
        dtParametri.Rows.Add(New Object() {"PREVENTIVO STAMPA INTESTAZIONE", Preventivo_StampaIntestazione})


        dtParametri.Rows.Add(New Object() {"DIPENDENTI TESSERINO TEMPLATE", DipendentiTesserino_Template})
        dtParametri.Rows.Add(New Object() {"DOCUMENTO INTESTAZIONE POSIZIONE", DocumentoIntestazionePosizione})
        dtParametri.Rows.Add(New Object() {"DOCUMENTI BORDI COLORE", Documenti_BordiColore})
        dtParametri.Rows.Add(New Object() {"ALIQUOTA IRES", AliquotaIRES})
        dtParametri.Rows.Add(New Object() {"PAGAMENTI COLORE TESTO", PagamentiColoreTesto})
        dtParametri.Rows.Add(New Object() {"PAGAMENTI COLORE SFONDO", PagamentiColoreSfondo})

        dtParametri.Rows.Add(New Object() {"EMAIL WAITING TIME", EmailWaitingTime})

        dtParametri.Rows.Add(New Object() {"SENDING EMAIL SORTING", SendingEmailSorting})

        dtParametri.Rows.Add(New Object() {"RICERCA CLIENTE SORT", RicercaClienteSort})
        ' Written as the enum's Integer so the implicit conversion in Load can read it back.
        ' RicercaTipoEnum members must keep their numbers for saved search types to stay the
        ' same.
        dtParametri.Rows.Add(New Object() {"RICERCA CLIENTE TIPO", CInt(RicercaClienteTipo)})

        dtParametri.Rows.Add(New Object() {"RICERCA AMMINISTRATORE SORT", RicercaAmministratoreSort})
        dtParametri.Rows.Add(New Object() {"RICERCA AMMINISTRATORE TIPO", CInt(RicercaAmministratoreTipo)})

        dtParametri.Rows.Add(New Object() {"RICERCA FORNITORE SORT", RicercaFornitoreSort})
        dtParametri.Rows.Add(New Object() {"RICERCA FORNITORE TIPO", CInt(RicercaFornitoreTipo)})

        dtParametri.Rows.Add(New Object() {"RICERCA PREVENTIVO SORT", RicercaPreventivoSort})
        dtParametri.Rows.Add(New Object() {"RICERCA PREVENTIVO TIPO", CInt(RicercaPreventivoTipo)})

        dtParametri.Rows.Add(New Object() {"RICERCA DIPENDENTE SORT", RicercaDipendenteSort})
        dtParametri.Rows.Add(New Object() {"RICERCA DIPENDENTE TIPO", CInt(RicercaDipendenteTipo)})

        dtParametri.Rows.Add(New Object() {"STAMPA FATTURATO SORT", StampaFatturatoSort})

        dtParametri.Rows.Add(New Object() {"CLIENTI GESTIONE MULTI ARCHIVIO", ClientiGestioneMultiArchivio})

        dtParametri.Rows.Add(New Object() {"CLIENTI VISUALIZZA SITUAZIONE PAGAMENTI", ClientiVisualizzaSituazionePagamenti})
        dtParametri.Rows.Add(New Object() {"CLIENTI VISUALIZZA SITUAZIONE PAGAMENTI PER MESI", ClientiVisualizzaSituazionePagamentiPerMesi})
        dtParametri.Rows.Add(New Object() {"CLIENTI PAGAMENTI ORANGE", ClientiPagamentiOrange})

        dtParametri.Rows.Add(New Object() {"FATTURE NUMERAZIONE SEPARATA", FattureNumerazioneSeparata})

        dtParametri.Rows.Add(New Object() {"DICITURA PAGAMENTO STANDARD", DicituraPagamentoStandard})
        dtParametri.Rows.Add(New Object() {"DICITURA PAGAMENTO STANDARD FONT NAME", DicituraPagamentoStandardFontName})
        dtParametri.Rows.Add(New Object() {"DICITURA PAGAMENTO STANDARD FONT SIZE", DicituraPagamentoStandardFontSize})

        dtParametri.Rows.Add(New Object() {"STAMPA RIFERIMENTO SU DOCUMENTI", FatturaHasStampaRiferimento})
        dtParametri.Rows.Add(New Object() {"TESTO RIFERIMENTO SU DOCUMENTI", FatturaStampaRiferimentoText})

        dtParametri.Rows.Add(New Object() {"REGISTRO FATTURE TEMPLATE", RegistroFatture_Template})
        dtParametri.Rows.Add(New Object() {"GESTIONE PAGAMENTI CLIENTI SHOW PAGATI", GestionePagamentiClienti_ShowPagati})
        dtParametri.Rows.Add(New Object() {"GESTIONE PAGAMENTI CLIENTI TIPO DOCUMENTO", GestionePagamentiClienti_TipoDocumento})
        dtParametri.Rows.Add(New Object() {"GESTIONE PAGAMENTI CLIENTI SORT", GestionePagamentiClienti_Sort})

        dtParametri.Rows.Add(New Object() {"INVIA FATTURE HAS CORPO HTML", InviaFattureHasCorpoHtml})

        dtParametri.Rows.Add(New Object() {"HAS GESTIONE IMPIANTI ANTENNE", HasGestioneImpiantiAntenne})

        dtParametri.Rows.Add(New Object() {"HAS UPDATES FILES TO REL 9.7", HasDoneAggiornamentoArchiviToRel_9_7})
        dtParametri.Rows.Add(New Object() {"HAS UPDATES FILE AMMINISTRATORI TO REL 9.7", HasDoneAggiornamentoArchivioAmministratoriToRel_9_7})
        dtParametri.Rows.Add(New Object() {"HAS UPDATES FILE PREVENTIVI TO REL 9.7", HasDoneAggiornamentoArchivioPreventiviToRel_9_7})

        dtParametri.Rows.Add(New Object() {"FATTURA PAGAMENTI STAMPA SITUAZIONE", Fattura_Pagamenti_StampaSituazione})
        dtParametri.Rows.Add(New Object() {"FATTURA PAGAMENTI DICITURA OK", Fattura_Pagamenti_DicituraSituazioneOK})
        dtParametri.Rows.Add(New Object() {"FATTURA PAGAMENTI GIORNI INSOLUTI", Fattura_Pagamenti_GiorniInsoluti})
        dtParametri.Rows.Add(New Object() {"FATTURA PAGAMENTI DICITURA INSOLUTI", Fattura_Pagamenti_DicituraSituazioneInsoluti})

        dtParametri.Rows.Add(New Object() {"GESTIONE PAGAMENTI CLIENTI RIFERIMENTO SHOW", GestionePagamentiClienti_RiferimentoShow})
        dtParametri.Rows.Add(New Object() {"RICERCA AVANZATA FATTURE RIFERIMENTO SHOW", RicercaAvanzata_RiferimentoShow})



        dsParams.Tables.Add(dtParametri)
        ' Replaces the whole shared file with the rows added above. Any code present in the
        ' old file but not added here is dropped, including the user keys copied in during
        ' seeding. A code added to Load must also be added here, or it is lost on the next
        ' Save.
        dsParams.WriteXml(ConfigurazioniSoftware.PercorsoFilesDB + "Parametri.xml", XmlWriteMode.WriteSchema)
        dtParametri.Dispose()
        dsParams.Dispose()
        HasData = True
    End Sub

#End Region


#Region "Properties"
    ''' <summary>
    ''' True after a shared file has been read in full, or after either save method. False after
    ''' Load falls back to built-in defaults.
    ''' </summary>
    Property HasData As Boolean
        Get
            Return _HasData
        End Get
        Set(value As Boolean)
            _HasData = value
        End Set
    End Property
    ''' <summary>
    ''' Neither Load nor Save reads or writes this flag, so it lasts only as long as the
    ''' instance.
    ''' </summary>
    Property IsLinguaModificata As Boolean
        Get
            Return _IsLinguaModificata
        End Get
        Set(value As Boolean)
            _IsLinguaModificata = value
        End Set
    End Property

    Property DataTestAggiornamenti As DateTime
        Get
            Return _DataTestAggiornamenti
        End Get
        Set(value As DateTime)
            If value <> _DataTestAggiornamenti Then _DataTestAggiornamenti = value
        End Set
    End Property

    Property LinguaUtente As String
        Get
            Return _LinguaUtente
        End Get
        Set(value As String)
            ' Visual Basic's string <> treats Nothing and "" as equal. Assigning Nothing while
            ' the field holds String.Empty leaves String.Empty in place, while assigning
            ' Nothing over non-empty text stores Nothing. Every string setter here with this
            ' guard behaves the same way.
            If value <> _LinguaUtente Then
                _LinguaUtente = value
            End If
        End Set
    End Property

    Property GiornoFatturazione As String
        Get
            Return _GiornoFatturazione
        End Get
        Set(value As String)
            If value <> _GiornoFatturazione Then _GiornoFatturazione = value
        End Set
    End Property

    Property Valuta As String
        Get
            Return _Valuta
        End Get
        Set(value As String)
            If value <> _Valuta Then _Valuta = value
        End Set
    End Property

    Property AliquotaIVA As Double
        Get
            Return _AliquotaIVA
        End Get
        Set(value As Double)
            _AliquotaIVA = value
        End Set
    End Property

    Property Ritenuta As Double
        Get
            Return _Ritenuta
        End Get
        Set(value As Double)
            _Ritenuta = value
        End Set
    End Property

    Property RitenutaFunzione As String
        Get
            Return _RitenutaFunzione
        End Get
        Set(value As String)
            If value <> _RitenutaFunzione Then _RitenutaFunzione = value
        End Set
    End Property

    Property Fornitori_Ritenuta As Double
        Get
            Return _Fornitori_Ritenuta
        End Get
        Set(value As Double)
            _Fornitori_Ritenuta = value
        End Set
    End Property

    Property Fornitori_RitenutaFunzione As String
        Get
            Return _Fornitori_RitenutaFunzione
        End Get
        Set(value As String)
            If value <> _Fornitori_RitenutaFunzione Then _Fornitori_RitenutaFunzione = value
        End Set
    End Property


    Property RitenutaApplicazione As String
        Get
            Return _RitenutaApplicazione
        End Get
        Set(value As String)
            If value <> _RitenutaApplicazione Then _RitenutaApplicazione = value
        End Set
    End Property


    Property RitenutaTesto As String
        Get
            Return _RitenutaTesto
        End Get
        Set(value As String)
            If value <> _RitenutaTesto Then _RitenutaTesto = value
        End Set
    End Property

    Property ProFormaTesto As String
        Get
            Return _ProFormaTesto
        End Get
        Set(value As String)
            If value <> _ProFormaTesto Then _ProFormaTesto = value
        End Set
    End Property

    Property StampaPagamenti As Boolean
        Get
            Return _StampaPagamenti
        End Get
        Set(value As Boolean)
            _StampaPagamenti = value
        End Set
    End Property

    Property ImportiConIVA As Boolean
        Get
            Return _ImportiConIVA
        End Get
        Set(value As Boolean)
            If value <> _ImportiConIVA Then
                _ImportiConIVA = value
            End If
        End Set
    End Property

    Property DecimaliArrotondamentoIVA As Integer
        Get
            Return _DecimaliArrotondamentoIVA
        End Get
        Set(value As Integer)
            If value <> _DecimaliArrotondamentoIVA Then
                _DecimaliArrotondamentoIVA = value
            End If
        End Set
    End Property

    Property TipoArrotondamentoIVA As String
        Get
            Return _TipoArrotondamentoIVA
        End Get
        Set(value As String)
            If value <> _TipoArrotondamentoIVA Then
                _TipoArrotondamentoIVA = value
            End If
        End Set
    End Property

    Property FattureNumerazioneProgressione As Integer
        Get
            Return _FattureNumerazioneProgressione
        End Get
        Set(value As Integer)
            _FattureNumerazioneProgressione = value
        End Set
    End Property

    Property FattureNumerazioneFormato As String
        Get
            Return _FattureNumerazioneFormato
        End Get
        Set(value As String)
            If value <> _FattureNumerazioneFormato Then
                _FattureNumerazioneFormato = value
            End If
        End Set
    End Property

    Property IvaApplicazione As String
        Get
            Return _IvaApplicazione
        End Get
        Set(value As String)
            If value <> _IvaApplicazione Then
                _IvaApplicazione = value
            End If
        End Set
    End Property

    Property StampaCodiceCliente As Boolean
        Get
            Return _StampaCodiceCliente
        End Get
        Set(value As Boolean)
            _StampaCodiceCliente = value
        End Set
    End Property

    Property LogoFattura As String
        Get
            Return _LogoFattura
        End Get
        Set(value As String)
            _LogoFattura = value
        End Set
    End Property
    Property LogoFatturaPdf As String
        Get
            Return _LogoFatturaPdf
        End Get
        Set(value As String)
            _LogoFatturaPdf = value
        End Set
    End Property

    Property SfondoFattura As String
        Get
            Return _SfondoFattura
        End Get
        Set(value As String)
            _SfondoFattura = value
        End Set
    End Property

    Property FatturaPiedeImmagine As String
        Get
            Return _FatturaPiedeImmagine
        End Get
        Set(value As String)
            _FatturaPiedeImmagine = value
        End Set
    End Property


    Property ProformaPiedeImmagine As String
        Get
            Return _ProformaPiedeImmagine
        End Get
        Set(value As String)
            _ProformaPiedeImmagine = value
        End Set
    End Property

    Property DdtPiedeImmagine As String
        Get
            Return _DdtPiedeImmagine
        End Get
        Set(value As String)
            _DdtPiedeImmagine = value
        End Set
    End Property

    Property PreventivoPiedeImmagine As String
        Get
            Return _PreventivoPiedeImmagine
        End Get
        Set(value As String)
            _PreventivoPiedeImmagine = value
        End Set
    End Property

    Property FatturaPiedeImmaginePdf As String
        Get
            Return _FatturaPiedeImmaginePdf
        End Get
        Set(value As String)
            _FatturaPiedeImmaginePdf = value
        End Set
    End Property

    Property TimbroFirmaLogo As String
        Get
            Return _TimbroFirmaLogo
        End Get
        Set(value As String)
            _TimbroFirmaLogo = value
        End Set
    End Property

    Property StampaMargineSX As Double
        Get
            Return _StampaMargineSX
        End Get
        Set(value As Double)
            If value <> _StampaMargineSX Then
                _StampaMargineSX = value
            End If
        End Set
    End Property

    Property StampaMargineTop As Double
        Get
            Return _StampaMargineTop
        End Get
        Set(value As Double)
            If value <> _StampaMargineTop Then
                _StampaMargineTop = value
            End If
        End Set
    End Property

    Property TestoInFattura As String
        Get
            Return _TestoInFattura
        End Get
        Set(value As String)
            If value <> _TestoInFattura Then
                _TestoInFattura = value
            End If
        End Set
    End Property

    Property PiedeFattura As String
        Get
            Return _PiedeFattura
        End Get
        Set(value As String)
            _PiedeFattura = value
        End Set
    End Property

    Property PiedeProforma As String
        Get
            Return _PiedeProforma
        End Get
        Set(value As String)
            _PiedeProforma = value
        End Set
    End Property

    Property PiedeDdt As String
        Get
            Return _PiedeDdt
        End Get
        Set(value As String)
            _PiedeDdt = value
        End Set
    End Property

    Property PiedeFatturaPdf As String
        Get
            Return _PiedeFatturaPdf
        End Get
        Set(value As String)
            _PiedeFatturaPdf = value
        End Set
    End Property

    Property PiedePreventivo As String
        Get
            Return _PiedePreventivo
        End Get
        Set(value As String)
            _PiedePreventivo = value
        End Set
    End Property

    Property PathFatture As String
        Get
            Return _PathFatture
        End Get
        Set(value As String)
            _PathFatture = value
        End Set
    End Property

    Property PiedeFatturaFontName As String
        Get
            Return _PiedeFatturaFontName
        End Get
        Set(value As String)
            If value <> _PiedeFatturaFontName Then
                _PiedeFatturaFontName = value
            End If
        End Set
    End Property

    Property PiedeProformaFontName As String
        Get
            Return _PiedeProformaFontName
        End Get
        Set(value As String)
            If value <> _PiedeProformaFontName Then
                _PiedeProformaFontName = value
            End If
        End Set
    End Property

    Property PiedeDdtFontName As String
        Get
            Return _PiedeDdtFontName
        End Get
        Set(value As String)
            If value <> _PiedeDdtFontName Then
                _PiedeDdtFontName = value
            End If
        End Set
    End Property

    Property PiedeFatturaPdfFontName As String
        Get
            Return _PiedeFatturaPdfFontName
        End Get
        Set(value As String)
            If value <> _PiedeFatturaPdfFontName Then
                _PiedeFatturaPdfFontName = value
            End If
        End Set
    End Property

    Property PiedePreventivoFontName As String
        Get
            Return _PiedePreventivoFontName
        End Get
        Set(value As String)
            If value <> _PiedePreventivoFontName Then
                _PiedePreventivoFontName = value
            End If
        End Set
    End Property

    Property PiedeFatturaFontSize As String
        Get
            Return _PiedeFatturaFontSize
        End Get
        Set(value As String)
            If value <> _PiedeFatturaFontSize Then
                _PiedeFatturaFontSize = value
            End If
        End Set
    End Property

    Property PiedeProformaFontSize As String
        Get
            Return _PiedeProformaFontSize
        End Get
        Set(value As String)
            If value <> _PiedeProformaFontSize Then
                _PiedeProformaFontSize = value
            End If
        End Set
    End Property

    Property PiedeDdtFontSize As String
        Get
            Return _PiedeDdtFontSize
        End Get
        Set(value As String)
            If value <> _PiedeDdtFontSize Then
                _PiedeDdtFontSize = value
            End If
        End Set
    End Property

    Property PiedeFatturaPdfFontSize As String
        Get
            Return _PiedeFatturaPdfFontSize
        End Get
        Set(value As String)
            If value <> _PiedeFatturaPdfFontSize Then
                _PiedeFatturaPdfFontSize = value
            End If
        End Set
    End Property

    Property PiedePreventivoFontSize As String
        Get
            Return _PiedePreventivoFontSize
        End Get
        Set(value As String)
            If value <> _PiedePreventivoFontSize Then
                _PiedePreventivoFontSize = value
            End If
        End Set
    End Property

    Property PiedeFatturaAllineamento As Integer
        Get
            Return _PiedeFatturaAllineamento
        End Get
        Set(value As Integer)
            _PiedeFatturaAllineamento = value
        End Set
    End Property

    Property PiedeProformaAllineamento As Integer
        Get
            Return _PiedeProformaAllineamento
        End Get
        Set(value As Integer)
            _PiedeProformaAllineamento = value
        End Set
    End Property

    Property PiedePreventivoAllineamento As Integer
        Get
            Return _PiedePreventivoAllineamento
        End Get
        Set(value As Integer)
            _PiedePreventivoAllineamento = value
        End Set
    End Property

    Property PiedeDdtAllineamento As Integer
        Get
            Return _PiedeDdtAllineamento
        End Get
        Set(value As Integer)
            _PiedeDdtAllineamento = value
        End Set
    End Property

    Property PiedeFatturaPdfAllineamento As Integer
        Get
            Return _PiedeFatturaPdfAllineamento
        End Get
        Set(value As Integer)
            _PiedeFatturaPdfAllineamento = value
        End Set
    End Property

    Property DicituraIvaStandard As String
        Get
            Return _DicituraIvaStandard
        End Get
        Set(value As String)
            _DicituraIvaStandard = value
        End Set
    End Property

    Property DicituraIvaStandardFontName As String
        Get
            Return _DicituraIvaStandardFontName
        End Get
        Set(value As String)
            If value <> _DicituraIvaStandardFontName Then _DicituraIvaStandardFontName = value
        End Set
    End Property

    Property DicituraIvaStandardFontSize As String
        Get
            Return _DicituraIvaStandardFontSize
        End Get
        Set(value As String)
            If value <> _DicituraIvaStandardFontSize Then _DicituraIvaStandardFontSize = value
        End Set
    End Property

    Property Documenti_BordiColore As String
        Get
            Return _Documenti_BordiColore
        End Get
        Set(value As String)
            If value <> _Documenti_BordiColore Then _Documenti_BordiColore = value
        End Set
    End Property

    Property AliquotaIRES As Double
        Get
            Return _AliquotaIRES
        End Get
        Set(value As Double)
            If value <> _AliquotaIRES Then
                _AliquotaIRES = value
            End If
        End Set
    End Property

    Property FatturaHasStampaRiferimento As Boolean
        Get
            Return _FatturaHasStampaRiferimento
        End Get
        Set(value As Boolean)
            _FatturaHasStampaRiferimento = value
        End Set
    End Property

    Property FatturaStampaRiferimentoText As String
        Get
            Return _FatturaStampaRiferimentoText
        End Get
        Set(value As String)
            If value <> _FatturaStampaRiferimentoText Then _FatturaStampaRiferimentoText = value
        End Set
    End Property

    Property OrdineFattureAutomatiche As OrdineFattureAutomaticheEnum
        Get
            Return _OrdineFattureAutomatiche
        End Get
        Set(value As OrdineFattureAutomaticheEnum)
            _OrdineFattureAutomatiche = value
        End Set
    End Property

    Property TipoEmissioneFattureDaDDT As Integer
        Get
            Return _TipoEmissioneFattureDaDDT
        End Get
        Set(value As Integer)
            _TipoEmissioneFattureDaDDT = value
        End Set
    End Property

    Property RicercaAvanzata_RiferimentoShow As Boolean
        Get
            Return _RicercaAvanzata_RiferimentoShow
        End Get
        Set(value As Boolean)
            _RicercaAvanzata_RiferimentoShow = value
        End Set
    End Property

    Property GestionePagamentiClienti_RiferimentoShow As Boolean
        Get
            Return _GestionePagamentiClienti_RiferimentoShow
        End Get
        Set(value As Boolean)
            _GestionePagamentiClienti_RiferimentoShow = value
        End Set
    End Property

    Property RegimeFiscale As Integer
        Get
            Return _RegimeFiscale
        End Get
        Set(value As Integer)
            _RegimeFiscale = value
        End Set
    End Property

    Property RegimeFiscaleTesto As String
        Get
            Return _RegimeFiscaleTesto
        End Get
        Set(value As String)
            If value <> _RegimeFiscaleTesto Then _RegimeFiscaleTesto = value
        End Set
    End Property

    Property ImpostaBollo As Double
        Get
            Return _ImpostaBollo
        End Get
        Set(value As Double)
            _ImpostaBollo = value
        End Set
    End Property

    Property ImpostaBolloOltre As Double
        Get
            Return _ImpostaBolloOltre
        End Get
        Set(value As Double)
            _ImpostaBolloOltre = value
        End Set
    End Property

    Property ImpostaBolloDicitura As String
        Get
            Return _ImpostaBolloDicitura
        End Get
        Set(value As String)
            If value <> _ImpostaBolloDicitura Then _ImpostaBolloDicitura = value
        End Set
    End Property

    Property StampaIntestazioneInFattura As Boolean
        Get
            Return _StampaIntestazioneInFattura
        End Get
        Set(value As Boolean)
            _StampaIntestazioneInFattura = value
        End Set
    End Property

    Property CopieFattura As Integer
        Get
            Return _CopieFattura
        End Get
        Set(value As Integer)
            _CopieFattura = value
        End Set
    End Property

    Property CopieProforma As Integer
        Get
            Return _CopieProforma
        End Get
        Set(value As Integer)
            If value <> _CopieProforma Then _CopieProforma = value
        End Set
    End Property

    Property ProformaStampaSoloTotale As Boolean
        Get
            Return _ProformaStampaSoloTotale
        End Get
        Set(value As Boolean)
            _ProformaStampaSoloTotale = value
        End Set
    End Property

    Property PercorsoBackup As String
        Get
            Return _PercorsoBackup
        End Get
        Set(value As String)
            If value <> _PercorsoBackup Then _PercorsoBackup = value
        End Set
    End Property

    ''' <summary>
    ''' Server FTP dell'assistenza a cui l'invio archivi spedisce Dati\ (ftp://utente:password@host:porta).
    ''' </summary>
    Property FtpArchivi As String = "ftp://ftp-user:YOUR_FTP_PASSWORD@" & Constants.Site.WebUrl & ":21217"

    Property DataUltimoBackup As Date
        Get
            Return _DataUltimoBackup
        End Get
        Set(value As Date)
            _DataUltimoBackup = value
        End Set
    End Property

    Property NumerazioneSeparataNoteAccredito As Boolean
        Get
            Return _NumerazioneSeparataNoteAccredito
        End Get
        Set(value As Boolean)
            If value <> _NumerazioneSeparataNoteAccredito Then _NumerazioneSeparataNoteAccredito = value
        End Set
    End Property

    Property MailFattureOggetto As String
        Get
            Return _MailFattureOggetto
        End Get
        Set(value As String)
            If value <> _MailFattureOggetto Then _MailFattureOggetto = value
        End Set
    End Property

    Property MailFattureCorpo As String
        Get
            Return _MailFattureCorpo
        End Get
        Set(value As String)
            If value <> _MailFattureCorpo Then _MailFattureCorpo = value
        End Set
    End Property


    Property MailFattureHasConfermaLettura As Boolean
        Get
            Return _MailFattureHasConfermaLettura
        End Get
        Set(value As Boolean)
            If value <> _MailFattureHasConfermaLettura Then _MailFattureHasConfermaLettura = value
        End Set
    End Property


    Property ScreenSize As String
        Get
            Return _ScreenSize
        End Get
        Set(value As String)
            If value <> _ScreenSize Then _ScreenSize = value
        End Set
    End Property

    Property EmailWaitingTime As Integer
        Get
            Return _EmailWaitingTime
        End Get
        Set(value As Integer)
            _EmailWaitingTime = value
        End Set
    End Property

    Property SendingEmailSorting As Integer
        Get
            Return _SendingEmailSorting
        End Get
        Set(value As Integer)
            _SendingEmailSorting = value
        End Set
    End Property

    Property EstrattoContoClienti_Template As String
        Get
            Return _EstrattoContoClienti_Template
        End Get
        Set(value As String)
            _EstrattoContoClienti_Template = value
        End Set
    End Property

    Property EstrattoContoClienti_ClientiID As String
        Get
            Return _EstrattoContoClienti_ClientiID
        End Get
        Set(value As String)
            _EstrattoContoClienti_ClientiID = value
        End Set
    End Property


    Property EstrattoContoClienti_SavingPath As String
        Get
            Return _EstrattoContoClienti_SavingPath
        End Get
        Set(value As String)
            _EstrattoContoClienti_SavingPath = value
        End Set
    End Property


    Property Certificazioni_Template As String
        Get
            Return _Certificazioni_Template
        End Get
        Set(value As String)
            _Certificazioni_Template = value
        End Set
    End Property

    Property Certificazioni_ClientiID As String
        Get
            Return _Certificazioni_ClientiID
        End Get
        Set(value As String)
            _Certificazioni_ClientiID = value
        End Set
    End Property

    Property Certificazioni_SavingPath As String
        Get
            Return _Certificazioni_SavingPath
        End Get
        Set(value As String)
            _Certificazioni_SavingPath = value
        End Set
    End Property

    Property Certificazioni_TipoArchivio As Integer
        Get
            Return _Certificazioni_TipoArchivio
        End Get
        Set(value As Integer)
            _Certificazioni_TipoArchivio = value
        End Set
    End Property


    Property Certificazioni_AttoNotorieta_Template As String
        Get
            Return _Certificazioni_AttoNotorieta_Template
        End Get
        Set(value As String)
            _Certificazioni_AttoNotorieta_Template = value
        End Set
    End Property

    Property Certificazioni_AttoNotorieta_ClientiID As String
        Get
            Return _Certificazioni_AttoNotorieta_ClientiID
        End Get
        Set(value As String)
            _Certificazioni_AttoNotorieta_ClientiID = value
        End Set
    End Property

    Property Certificazioni_ClientiSorting As String
        Get
            Return _Certificazioni_ClientiSorting
        End Get
        Set(value As String)
            _Certificazioni_ClientiSorting = value
        End Set
    End Property

    Property Preventivo_Path As String
        Get
            Return _Preventivo_Path
        End Get
        Set(value As String)
            _Preventivo_Path = value
        End Set
    End Property

    Property Preventivo_Template As String
        Get
            Return _Preventivo_Template
        End Get
        Set(value As String)
            _Preventivo_Template = value
        End Set
    End Property

    Property Preventivo_Logo As String
        Get
            Return _Preventivo_Logo
        End Get
        Set(value As String)
            _Preventivo_Logo = value
        End Set
    End Property

    Property Preventivo_Sfondo As String
        Get
            Return _Preventivo_Sfondo
        End Get
        Set(value As String)
            _Preventivo_Sfondo = value
        End Set
    End Property

    Property Preventivo_StampaIntestazione As Boolean
        Get
            Return _Preventivo_StampaIntestazione
        End Get
        Set(value As Boolean)
            _Preventivo_StampaIntestazione = value
        End Set
    End Property

    Property DipendentiTesserino_Template As String
        Get
            Return _DipendentiTesserino_Template
        End Get
        Set(value As String)
            _DipendentiTesserino_Template = value
        End Set
    End Property

    Property DocumentoIntestazionePosizione As String
        Get
            Return _DocumentoIntestazionePosizione
        End Get
        Set(value As String)
            _DocumentoIntestazionePosizione = value
        End Set
    End Property

    Property ProFormaTestoSuFattura As String
        Get
            Return _ProFormaTestoSuFattura
        End Get
        Set(value As String)
            If value <> _ProFormaTestoSuFattura Then _ProFormaTestoSuFattura = value
        End Set
    End Property

    Property RicercaClienteSort As String
        Get
            Return _RicercaClienteSort
        End Get
        Set(value As String)
            If value <> _RicercaClienteSort Then _RicercaClienteSort = value
        End Set
    End Property

    Property RicercaClienteTipo As RicercaTipoEnum
        Get
            Return _RicercaClienteTipo
        End Get
        Set(value As RicercaTipoEnum)
            _RicercaClienteTipo = value
        End Set
    End Property

    Property StampaFatturatoSort As String
        Get
            Return _StampaFatturatoSort
        End Get
        Set(value As String)
            If value <> _StampaFatturatoSort Then _StampaFatturatoSort = value
        End Set
    End Property

    Property RicercaAmministratoreSort As String
        Get
            Return _RicercaAmministratoreSort
        End Get
        Set(value As String)
            If value <> _RicercaAmministratoreSort Then _RicercaAmministratoreSort = value
        End Set
    End Property

    Property RicercaAmministratoreTipo As RicercaTipoEnum
        Get
            Return _RicercaAmministratoreTipo
        End Get
        Set(value As RicercaTipoEnum)
            _RicercaAmministratoreTipo = value
        End Set
    End Property

    Property RicercaFornitoreSort As String
        Get
            Return _RicercaFornitoreSort
        End Get
        Set(value As String)
            If value <> _RicercaFornitoreSort Then _RicercaFornitoreSort = value
        End Set
    End Property

    Property RicercaPreventivoTipo() As RicercaTipoEnum
        Get
            Return _RicercaPreventivoTipo
        End Get
        Set(ByVal value As RicercaTipoEnum)
            _RicercaPreventivoTipo = value
        End Set
    End Property

    Property RicercaPreventivoSort As String
        Get
            Return _RicercaPreventivoSort
        End Get
        Set(value As String)
            If value <> _RicercaPreventivoSort Then _RicercaPreventivoSort = value
        End Set
    End Property


    Property RicercaFornitoreTipo As RicercaTipoEnum
        Get
            Return _RicercaFornitoreTipo
        End Get
        Set(value As RicercaTipoEnum)
            _RicercaFornitoreTipo = value
        End Set
    End Property


    Property RicercaDipendenteSort As String
        Get
            Return _RicercaDipendenteSort
        End Get
        Set(value As String)
            If value <> _RicercaDipendenteSort Then _RicercaDipendenteSort = value
        End Set
    End Property

    Property RicercaDipendenteTipo As RicercaTipoEnum
        Get
            Return _RicercaDipendenteTipo
        End Get
        Set(value As RicercaTipoEnum)
            _RicercaDipendenteTipo = value
        End Set
    End Property



    Property PagamentiColoreTesto As String
        Get
            Return _PagamentiColoreTesto
        End Get
        Set(value As String)
            If value <> _PagamentiColoreTesto Then _PagamentiColoreTesto = value
        End Set
    End Property

    Property PagamentiColoreSfondo As String
        Get
            Return _PagamentiColoreSfondo
        End Get
        Set(value As String)
            If value <> _PagamentiColoreSfondo Then _PagamentiColoreSfondo = value
        End Set
    End Property

    Property ClientiGestioneMultiArchivio As Boolean
        Get
            Return _ClientiGestioneMultiArchivio
        End Get
        Set(value As Boolean)
            _ClientiGestioneMultiArchivio = value
        End Set
    End Property

    Property ClientiGestioneMultiArchivio_ArchivioSelecetd As String
        Get
            Return _ClientiGestioneMultiArchivio_ArchivioSelecetd
        End Get
        Set(value As String)
            If value <> _ClientiGestioneMultiArchivio_ArchivioSelecetd Then _ClientiGestioneMultiArchivio_ArchivioSelecetd = value
        End Set
    End Property

    Property ClientiVisualizzaSituazionePagamenti As Boolean
        Get
            Return _ClientiVisualizzaSituazionePagamenti
        End Get
        Set(value As Boolean)
            _ClientiVisualizzaSituazionePagamenti = value
        End Set
    End Property

    Property ClientiVisualizzaSituazionePagamentiPerMesi As Integer
        Get
            Return _ClientiVisualizzaSituazionePagamentiPerMesi
        End Get
        Set(value As Integer)
            _ClientiVisualizzaSituazionePagamentiPerMesi = value
        End Set
    End Property


    Property FattureNumerazioneSeparata As Boolean
        Get
            Return _FattureNumerazioneSeparata
        End Get
        Set(value As Boolean)
            _FattureNumerazioneSeparata = value
        End Set
    End Property

    Property DicituraPagamentoStandard As String
        Get
            Return _DicituraPagamentoStandard
        End Get
        Set(value As String)
            _DicituraPagamentoStandard = value
        End Set
    End Property

    Property DicituraPagamentoStandardFontName As String
        Get
            Return _DicituraPagamentoStandardFontName
        End Get
        Set(value As String)
            If value <> _DicituraPagamentoStandardFontName Then _DicituraPagamentoStandardFontName = value
        End Set
    End Property

    Property DicituraPagamentoStandardFontSize As String
        Get
            Return _DicituraPagamentoStandardFontSize
        End Get
        Set(value As String)
            If value <> _DicituraPagamentoStandardFontSize Then _DicituraPagamentoStandardFontSize = value
        End Set
    End Property


    Property RegistroFatture_Template As String
        Get
            Return _RegistroFatture_Template
        End Get
        Set(value As String)
            _RegistroFatture_Template = value
        End Set
    End Property

    Property GestionePagamentiClienti_Sort As String
        Get
            Return _GestionePagamentiClienti_Sort
        End Get
        Set(value As String)
            If value <> _GestionePagamentiClienti_Sort Then _GestionePagamentiClienti_Sort = value
        End Set
    End Property


    Property GestionePagamentiClienti_TipoDocumento As String
        Get
            Return _GestionePagamentiClienti_TipoDocumento
        End Get
        Set(value As String)
            If value <> _GestionePagamentiClienti_TipoDocumento Then _GestionePagamentiClienti_TipoDocumento = value
        End Set
    End Property

    Property GestionePagamentiClienti_ShowPagati As Boolean
        Get
            Return _GestionePagamentiClienti_ShowPagati
        End Get
        Set(value As Boolean)
            _GestionePagamentiClienti_ShowPagati = value
        End Set
    End Property

    Property InviaFattureHasCorpoHtml As Boolean
        Get
            Return _InviaFattureHasCorpoHtml
        End Get
        Set(value As Boolean)
            _InviaFattureHasCorpoHtml = value
        End Set
    End Property

    Property HasGestioneImpiantiAntenne As Boolean
        Get
            Return _HasGestioneImpiantiAntenne
        End Get
        Set(value As Boolean)
            _HasGestioneImpiantiAntenne = value
        End Set
    End Property

    Property HasDoneAggiornamentoArchiviToRel_9_7 As Boolean
        Get
            Return _HasDoneAggiornamentoArchiviToRel_9_7
        End Get
        Set(value As Boolean)
            _HasDoneAggiornamentoArchiviToRel_9_7 = value
        End Set
    End Property

    Property HasDoneAggiornamentoArchivioAmministratoriToRel_9_7 As Boolean
        Get
            Return _HasDoneAggiornamentoArchivioAmministratoriToRel_9_7
        End Get
        Set(value As Boolean)
            _HasDoneAggiornamentoArchivioAmministratoriToRel_9_7 = value
        End Set
    End Property

    Property HasDoneAggiornamentoArchivioPreventiviToRel_9_7 As Boolean
        Get
            Return _HasDoneAggiornamentoArchivioPreventiviToRel_9_7
        End Get
        Set(value As Boolean)
            _HasDoneAggiornamentoArchivioPreventiviToRel_9_7 = value
        End Set
    End Property

    Property ClientiPagamentiOrange As Integer
        Get
            Return _ClientiPagamentiOrange
        End Get
        Set(value As Integer)
            _ClientiPagamentiOrange = value
        End Set
    End Property

    Property Fattura_Pagamenti_StampaSituazione As Boolean
        Get
            Return _Fattura_Pagamenti_StampaSituazione
        End Get
        Set(value As Boolean)
            _Fattura_Pagamenti_StampaSituazione = value
        End Set
    End Property

    Property Fattura_Pagamenti_DicituraSituazioneOK As String
        Get
            Return _Fattura_Pagamenti_DicituraSituazioneOK
        End Get
        Set(value As String)
            If value <> _Fattura_Pagamenti_DicituraSituazioneOK Then _Fattura_Pagamenti_DicituraSituazioneOK = value
        End Set
    End Property

    Property Fattura_Pagamenti_GiorniInsoluti As Integer
        Get
            Return _Fattura_Pagamenti_GiorniInsoluti
        End Get
        Set(value As Integer)
            _Fattura_Pagamenti_GiorniInsoluti = value
        End Set
    End Property

    Property Fattura_Pagamenti_DicituraSituazioneInsoluti As String
        Get
            Return _Fattura_Pagamenti_DicituraSituazioneInsoluti
        End Get
        Set(value As String)
            If value <> _Fattura_Pagamenti_DicituraSituazioneInsoluti Then _Fattura_Pagamenti_DicituraSituazioneInsoluti = value
        End Set
    End Property
#End Region


End Class
