Imports System.Text
Imports System.Security.Cryptography
Imports System.Globalization

''' <summary>
''' Checks and tracks the product licence and the trial period for the main product and three add-on
''' modules, and builds the encrypted activation-request file. Every public method reads
''' ConfigurazioniSoftware, so that property must be assigned first.
''' </summary>
Public Class Licenza

    ''' <summary>
    ''' Questa classe gestisce la licenza del prodotto
    ''' </summary>

#Region "Dichiarazione Oggetti"

    ''' <summary>
    ''' Backing field for ConfigurazioniSoftware. The constructor leaves it unset, and every
    ''' licence, trial and request method dereferences it for CurrentUser, Constants and file paths,
    ''' so it must be assigned before any of them runs.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' Used only by ControllaLicenza, to test for the old trial file and to delete it.
    ''' </summary>
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    Private ReadOnly FunzioniWeb As New FunzioniComuni.GestioneWeb
    ''' <summary>
    ''' Shared by all Licenza instances. GeneraChiaveLicenzaTest regenerates its key and IV on each
    ''' call, and CriptaStringa builds its encryptors from this instance.
    ''' </summary>
    Private Shared ReadOnly myRijndael As New RijndaelManaged
    ''' <summary>
    ''' Filled by GeneraChiaveLicenzaTest from the freshly generated Rijndael key. CriptaStringa
    ''' reads it, so encryption is only meaningful after that assignment.
    ''' </summary>
    Private key As Byte()
    ''' <summary>
    ''' Filled together with key. It is packed with the key into field E6a by CriptaChiavi.
    ''' </summary>
    Private IV As Byte()

#End Region

    ''' <summary>
    ''' No initialisation is done here. Callers must set ConfigurazioniSoftware before calling
    ''' anything else.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Selects which digit layout DataToControlString and ControlStringToData use.
    ''' DataControlloAssistenza has no branch of its own and is handled by the final Else branch of
    ''' both methods.
    ''' </summary>
    Public Enum TipoDalmenoControl
        DataAttivazione = 1
        DataCorrente = 2
        DataRichiesta = 3
        DataControlloWeb = 4
        DataControlloAssistenza = 5
    End Enum

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    ''' <summary>
    ''' Main licence check. It migrates the old trial file, reads the trial and licence records,
    ''' then either creates a fresh trial, validates the registration key, or evaluates the existing
    ''' trial. It must run before the module checks, because TestaLicenza sets the module flags they
    ''' read and TestaLicenzaTrial uses the main Trial validity when evaluating module trials.
    ''' </summary>
    Public Sub ControllaLicenza()

        ' The old trial file is copied over the new path only when a licence file exists. With
        ' overwrite set to True, any current FileTrial is replaced.
        If FunzioniFiles.File.TestaEsistenza(Me.ConfigurazioniSoftware.FileTrial_Old) Then

            If FunzioniFiles.File.TestaEsistenza(Me.ConfigurazioniSoftware.FileLicenza) Then

                System.IO.File.Copy(Me.ConfigurazioniSoftware.FileTrial_Old, Me.ConfigurazioniSoftware.FileTrial, True)

            End If

            ' The old file is deleted in both cases, so without a licence file its contents are
            ' discarded rather than migrated.
            FunzioniFiles.File.Delete(Me.ConfigurazioniSoftware.FileTrial_Old)

        End If

        ' Both records must be read before the HasData tests below, which depend on what Read
        ' loaded.
        Me.ConfigurazioniSoftware.CurrentUser.Trial.Read()
        Me.ConfigurazioniSoftware.CurrentUser.License.Read()

        With Me.ConfigurazioniSoftware.CurrentUser

            ' Missing user data or missing licence data sends the flow to the trial path. Only
            ' when both are present is the registration key examined.
            If Not .HasData OrElse Not .License.HasData Then

                If Not .Trial.HasData Then

                    With .Trial
                        ' Dates are stored as encoded digit strings, not DateTime values.
                        ' ControlloTrial = 2 is a value TestaLicenzaTrial does not treat as
                        ' blocked; 1 is the blocked marker.
                        .DataInstallazione = Me.DataToControlString(My.Computer.Clock.LocalTime, TipoDalmenoControl.DataAttivazione)
                        .DataUltimoAccesso = Me.DataToControlString(My.Computer.Clock.LocalTime, TipoDalmenoControl.DataCorrente)
                        .ControlloTrial = 2
                        .Write()

                        ' On a first run the full trial length is granted. These two values are
                        ' assigned after Write().
                        .GiorniUtilizzoResiduo = Me.ConfigurazioniSoftware.Constants.Application.GiorniValiditaTrial

                        .Validita = ControlloTrialResult.TrialMode
                    End With

                Else

                    TestaLicenzaTrial(.Trial)

                End If

            Else

                ' An empty key, or one that fails TestaLicenza, falls back to the trial evaluation
                ' exactly as if no licence existed.
                If .License.RegistrationKey <> String.Empty Then

                    ' Besides the result, TestaLicenza resets and sets the IsLicensedExtended,
                    ' IsLicensedDipendenti and IsLicensedMagazzino flags on CurrentUser.
                    If TestaLicenza(.License.RegistrationKey) Then

                        .Trial.Validita = ControlloTrialResult.Licensed

                    Else

                        TestaLicenzaTrial(.Trial)

                    End If

                Else

                    TestaLicenzaTrial(.Trial)

                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' Same decision shape as ControllaLicenza, but for the TrialExtended and LicenseExtended
    ''' records. It never calls TestaLicenza and relies on the IsLicensedExtended flag already set
    ''' by it. The trial is evaluated without messages, so its validity follows the main Trial.
    ''' </summary>
    Public Sub ControllaLicenzaExtended()

        With Me.ConfigurazioniSoftware.CurrentUser

            .TrialExtended.Read()
            .LicenseExtended.Read()

            ' When user data and LicenseExtended data are both present, nothing is evaluated, and
            ' TrialExtended.Validita keeps whatever value it had.
            If Not .HasData OrElse Not .LicenseExtended.HasData Then

                If Not .TrialExtended.HasData Then

                    With .TrialExtended
                        .DataInstallazione = Me.DataToControlString(My.Computer.Clock.LocalTime, TipoDalmenoControl.DataAttivazione)
                        .DataUltimoAccesso = Me.DataToControlString(My.Computer.Clock.LocalTime, TipoDalmenoControl.DataCorrente)
                        .ControlloTrial = 2
                        .Write()

                        .GiorniUtilizzoResiduo = Me.ConfigurazioniSoftware.Constants.Application.GiorniValiditaTrial

                        .Validita = ControlloTrialResult.TrialMode
                    End With

                Else

                    ' A module flag already set by TestaLicenza skips the trial evaluation
                    ' entirely.
                    If Not .IsLicensedExtended Then

                        TestaLicenzaTrial(.TrialExtended, False)

                    End If

                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' Dipendenti variant of ControllaLicenzaExtended. It has the same flow, uses the Dipendenti
    ''' records, and skips the trial when IsLicensedDipendenti is set.
    ''' </summary>
    Public Sub ControllaLicenzaDipendenti()

        With Me.ConfigurazioniSoftware.CurrentUser

            .TrialDipendenti.Read()
            .LicenseDipendenti.Read()

            If Not .HasData OrElse Not .LicenseDipendenti.HasData Then

                If Not .TrialDipendenti.HasData Then

                    With .TrialDipendenti
                        .DataInstallazione = Me.DataToControlString(My.Computer.Clock.LocalTime, TipoDalmenoControl.DataAttivazione)
                        .DataUltimoAccesso = Me.DataToControlString(My.Computer.Clock.LocalTime, TipoDalmenoControl.DataCorrente)
                        .ControlloTrial = 2
                        .Write()

                        .GiorniUtilizzoResiduo = Me.ConfigurazioniSoftware.Constants.Application.GiorniValiditaTrial

                        .Validita = ControlloTrialResult.TrialMode
                    End With

                Else

                    If Not .IsLicensedDipendenti Then

                        TestaLicenzaTrial(.TrialDipendenti, False)

                    End If

                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' Magazzino variant of ControllaLicenzaExtended. It has the same flow, uses the Magazzino
    ''' records, and skips the trial when IsLicensedMagazzino is set.
    ''' </summary>
    Public Sub ControllaLicenzaMagazzino()

        With Me.ConfigurazioniSoftware.CurrentUser

            .TrialMagazzino.Read()
            .LicenseMagazzino.Read()

            If Not .HasData OrElse Not .LicenseMagazzino.HasData Then

                If Not .TrialMagazzino.HasData Then

                    With .TrialMagazzino
                        .DataInstallazione = Me.DataToControlString(My.Computer.Clock.LocalTime, TipoDalmenoControl.DataAttivazione)
                        .DataUltimoAccesso = Me.DataToControlString(My.Computer.Clock.LocalTime, TipoDalmenoControl.DataCorrente)
                        .ControlloTrial = 2
                        .Write()

                        .GiorniUtilizzoResiduo = Me.ConfigurazioniSoftware.Constants.Application.GiorniValiditaTrial

                        .Validita = ControlloTrialResult.TrialMode
                    End With

                Else

                    If Not .IsLicensedMagazzino Then

                        TestaLicenzaTrial(.TrialMagazzino, False)

                    End If

                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' Derives several letter codes from PartitaIva, RagioneSociale, Mail and the decoded
    ''' installation date. It then compares the user key character by character at fixed positions.
    ''' Each candidate value is a Double stored into an Integer, so it is rounded, and it is
    ''' accepted only if it falls in the ASCII ranges A–Z or a–z; accepted letters are uppercased.
    ''' </summary>
    Public Function TestaLicenza(ChiaveUtente As String) As Boolean

        'Verifica la validità della RegistrationKey, i valori necessari:
        ' - La Registration Key (se TestaLicenza viene chiamata dalla funzione ControllaLicenza,
        '   il valore viene passato in automatico al Sub TestaLicenza, argomento ChiaveUtente)
        ' - Ragione sociale, Partita IVA e Mail dell'utente corrente
        ' - La DataInstallazione della tabella Trial

        Dim sRagioneSociale As String = Me.ConfigurazioniSoftware.CurrentUser.RagioneSociale
        Dim msPartitaIVA As String = Me.ConfigurazioniSoftware.CurrentUser.PartitaIva
        Dim msMailDiInstallazione As String = Me.ConfigurazioniSoftware.CurrentUser.Mail
        ' The date comes from Trial.DataInstallazione, so Trial must have been read. A malformed
        ' string makes ControlStringToData throw here.
        Dim mdDataInstallazione As DateTime = Me.ControlStringToData(Me.ConfigurazioniSoftware.CurrentUser.Trial.DataInstallazione, TipoDalmenoControl.DataAttivazione)
        Dim Chiave As StringBuilder = New StringBuilder
        Dim mbContinua As Boolean = False
        Dim msCaratteri As String = String.Empty
        Dim miTemp As Integer = 0
        Dim miTempChar As Integer = 0

        ' Walks the even positions of PartitaIva from 0. Each non-zero digit d tries k = 1..25
        ' with d*(k²+Second−Minute)/2. Example: d=3, Second−Minute=5 gives 9, 13.5, 21, 31.5, 45,
        ' 62 for k=1..6, then 81 at k=7, so "Q" is appended.
        For miIndexPiva As Integer = 0 To msPartitaIVA.Length - 1 Step 2

            If IsNumeric(msPartitaIVA.Substring(miIndexPiva, 1)) AndAlso Convert.ToByte(msPartitaIVA.Substring(miIndexPiva, 1)) > 0 Then

                msCaratteri = String.Empty

                For miTempChar = 1 To 25

                    miTemp = Convert.ToByte(msPartitaIVA.Substring(miIndexPiva, 1)) * (Math.Pow(miTempChar, 2) + mdDataInstallazione.Second - mdDataInstallazione.Minute) / 2

                    If (miTemp >= 97 AndAlso miTemp <= 122) OrElse (miTemp >= 65 AndAlso miTemp <= 90) Then

                        msCaratteri = ChrW(miTemp)
                        Chiave.Append(msCaratteri.ToUpper)

                        Exit For

                    End If

                Next

            End If

            ' The first block contributes at most 4 letters. Zero digits or digits that never hit
            ' a letter can leave Chiave shorter.
            If Chiave.Length = 4 Then Exit For

        Next

        ' Second pass over even positions from 2, with the divisor Minute+index. Because the index
        ' is at least 2 the divisor is never zero. It stops once Chiave holds 6 letters.
        For miIndexPiva As Integer = 2 To msPartitaIVA.Length - 1 Step 2

            If IsNumeric(msPartitaIVA.Substring(miIndexPiva, 1)) AndAlso Convert.ToByte(msPartitaIVA.Substring(miIndexPiva, 1)) > 0 Then

                msCaratteri = String.Empty

                For miTempChar = 31 To 56 Step 2

                    miTemp = (Convert.ToByte(msPartitaIVA.Substring(miIndexPiva, 1)) * Math.Pow(miTempChar, 2) + mdDataInstallazione.Second) / (mdDataInstallazione.Minute + miIndexPiva)

                    If (miTemp >= 97 AndAlso miTemp <= 122) OrElse (miTemp >= 65 AndAlso miTemp <= 90) Then

                        msCaratteri = ChrW(miTemp)
                        Chiave.Append(msCaratteri.ToUpper)

                        Exit For

                    End If

                Next

            End If

            If Chiave.Length = 6 Then Exit For

        Next

        ' Month times 45, 41, …, 5; the first product in a letter range is appended. Month 2 gives
        ' 90, "Z". Month 1 never reaches 65, so January appends nothing here.
        For miTempChar = 45 To 3 Step -4

            miTemp = mdDataInstallazione.Month * miTempChar

            If (miTemp >= 97 AndAlso miTemp <= 122) OrElse (miTemp >= 65 AndAlso miTemp <= 90) Then

                msCaratteri = ChrW(miTemp)
                Chiave.Append(msCaratteri.ToUpper)

                Exit For
            End If

        Next

        ' Year-based letter: (Year − 3k)/25 for k = 100, 160, …, 1000. For year 2020, k=100 gives
        ' 68.8, rounded to 69, which appends "E".
        For miTempChar = 100 To 1000 Step 60

            miTemp = (mdDataInstallazione.Year - (miTempChar * 3)) / 25

            If (miTemp >= 97 AndAlso miTemp <= 122) OrElse (miTemp >= 65 AndAlso miTemp <= 90) Then

                msCaratteri = ChrW(miTemp)
                Chiave.Append(msCaratteri.ToUpper)

                Exit For

            End If

        Next

        ' Day*k²/8 for k = 1, 12, 23, …. For day 1: 0.125 rounds to 0, 144/8 = 18, then 529/8 ≈
        ' 66.1 rounds to 66, which appends "B".
        For miTempChar = 1 To 100 Step 11

            miTemp = mdDataInstallazione.Day * (Math.Pow(miTempChar, 2)) / 8

            If (miTemp >= 97 AndAlso miTemp <= 122) OrElse (miTemp >= 65 AndAlso miTemp <= 90) Then

                msCaratteri = ChrW(miTemp)
                Chiave.Append(msCaratteri.ToUpper)

                Exit For

            End If

        Next

        ' Pass counter that scales the RagioneSociale offset. It also bounds the padding loop to
        ' ten passes.
        Dim i As Integer = 1

        ' Pads Chiave to 10 letters from RagioneSociale characters at even positions from 2. Each
        ' character's code is shifted by i*(Second−2*index)/4, so later passes give different
        ' candidates.
        While Chiave.Length < 10

            For miIndexRagioneSociale As Integer = 2 To sRagioneSociale.Length - 1 Step 2

                miTemp = AscW(sRagioneSociale.Substring(miIndexRagioneSociale, 1)) + (i * (mdDataInstallazione.Second - (miIndexRagioneSociale * 2)) / 4)

                If (miTemp >= 97 AndAlso miTemp <= 122) OrElse (miTemp >= 65 AndAlso miTemp <= 90) Then

                    msCaratteri = ChrW(miTemp)
                    Chiave.Append(msCaratteri.ToUpper)

                    If Chiave.Length = 10 Then Exit For

                End If
            Next

            i += 1

            If i > 10 Then Exit While

        End While

        'Se il codice è ancora più piccolo di 10, ripete il ciclo precedente ma parte dal 1
        While Chiave.Length < 10

            ' Fallback that reads characters from the first one onward. The divisor
            ' Hour+Minute+2*index is at least 2, so it cannot be zero.
            For miIndexRagioneSociale As Integer = 1 To sRagioneSociale.Length - 1

                miTemp = AscW(sRagioneSociale.Substring(miIndexRagioneSociale - 1, 1)) + (i ^ 2 / (mdDataInstallazione.Hour + mdDataInstallazione.Minute + (miIndexRagioneSociale * 2)))

                If (miTemp >= 97 AndAlso miTemp <= 122) OrElse (miTemp >= 65 AndAlso miTemp <= 90) Then

                    msCaratteri = ChrW(miTemp)
                    Chiave.Append(msCaratteri.ToUpper)

                    If Chiave.Length = 10 Then Exit For
                End If

            Next

            i += 1

            If i > 10 Then Exit While

        End While

        ' Code compared against key positions 10–14. Up to 3 letters come from PartitaIva digits
        ' at positions 3 onward, each tried with k = 2, 4, …, 100.
        Dim MagazzinoLicensedCode As New StringBuilder

        For miIndexPiva As Integer = 3 To msPartitaIVA.Length - 1

            If IsNumeric(msPartitaIVA.Substring(miIndexPiva, 1)) AndAlso Convert.ToByte(msPartitaIVA.Substring(miIndexPiva, 1)) > 0 Then

                msCaratteri = String.Empty

                For miTempChar = 2 To 100 Step 2

                    miTemp = Convert.ToByte(msPartitaIVA.Substring(miIndexPiva, 1)) * (miTempChar * 3 + mdDataInstallazione.Hour + mdDataInstallazione.Second) / 3

                    If (miTemp >= 97 AndAlso miTemp <= 122) OrElse (miTemp >= 65 AndAlso miTemp <= 90) Then

                        msCaratteri = ChrW(miTemp)
                        MagazzinoLicensedCode.Append(msCaratteri.ToUpper)

                        Exit For

                    End If

                Next

            End If

            If MagazzinoLicensedCode.Length = 3 Then Exit For

        Next

        i = 1

        ' Completes the code to 5 letters from Mail characters, scanning from the start, with at
        ' most one letter per character. The i counter stops it after 100 passes if the mail never
        ' yields enough.
        While MagazzinoLicensedCode.Length < 5

            For miMailIndex As Integer = 0 To msMailDiInstallazione.Length - 1

                For miTempChar = 1 To 100

                    miTemp = AscW(msMailDiInstallazione.Substring(miMailIndex, 1)) * (((100 + miTempChar) * 2) - mdDataInstallazione.Minute + mdDataInstallazione.Hour) / 235

                    If (miTemp >= 97 AndAlso miTemp <= 122) OrElse (miTemp >= 65 AndAlso miTemp <= 90) Then

                        msCaratteri = ChrW(miTemp)
                        MagazzinoLicensedCode.Append(msCaratteri.ToUpper)

                        Exit For

                    End If

                Next

                If MagazzinoLicensedCode.Length = 5 Then Exit For

            Next

            i += 1

            If i > 100 Then Exit While

        End While

        'Chiave Ditta Dipendente
        Dim DipendentiLicensedCode As String = String.Empty
        ' Three-letter code compared against key positions 2, 3 and 7. It scans Mail from the last
        ' character backwards, taking at most one letter per character. It is kept in its original
        ' case and uppercased only at comparison.
        i = 1
        For miMailIndex As Integer = msMailDiInstallazione.Length - 1 To 0 Step -1

            For miTempChar = 1 To 100

                miTemp = AscW(msMailDiInstallazione.Substring(miMailIndex, 1)) * (((100 + miTempChar) * 2) - mdDataInstallazione.Minute + mdDataInstallazione.Hour) / 220

                If (miTemp >= 97 AndAlso miTemp <= 122) OrElse (miTemp >= 65 AndAlso miTemp <= 90) Then

                    msCaratteri = ChrW(miTemp)

                    If i >= 1 AndAlso i <= 3 Then

                        DipendentiLicensedCode &= msCaratteri
                        i += 1

                    End If
                    If i > 3 Then Exit For

                End If

            Next

            If i > 3 Then Exit For

        Next

        ' Three-letter code compared against key positions 0, 5 and 8. It is built the same way as
        ' DipendentiLicensedCode, but with constants 135 and 225 and with Second in place of
        ' Minute.
        Dim ExtendedLicensedCode As String = String.Empty
        i = 1
        For miMailIndex As Integer = msMailDiInstallazione.Length - 1 To 0 Step -1

            For miTempChar = 1 To 100

                miTemp = AscW(msMailDiInstallazione.Substring(miMailIndex, 1)) * (((135 + miTempChar) * 2) - mdDataInstallazione.Second + mdDataInstallazione.Hour) / 225

                If (miTemp >= 97 AndAlso miTemp <= 122) OrElse (miTemp >= 65 AndAlso miTemp <= 90) Then

                    msCaratteri = ChrW(miTemp)

                    If i >= 1 AndAlso i <= 3 Then

                        ExtendedLicensedCode &= msCaratteri
                        i += 1

                    End If
                    If i > 3 Then Exit For

                End If

            Next

            If i > 3 Then Exit For

        Next

        ' Flags are reset first, so a key checked earlier cannot leave module rights set for this
        ' one.
        Me.ConfigurazioniSoftware.CurrentUser.IsLicensedExtended = False
        Me.ConfigurazioniSoftware.CurrentUser.IsLicensedDipendenti = False
        Me.ConfigurazioniSoftware.CurrentUser.IsLicensedMagazzino = False

        ' These comparisons assume the key has at least 8 characters and that
        ' DipendentiLicensedCode has 3 letters; Substring throws otherwise.
        If DipendentiLicensedCode.ToUpper.Substring(0, 1) = ChiaveUtente.Substring(2, 1) AndAlso
           DipendentiLicensedCode.ToUpper.Substring(1, 1) = ChiaveUtente.Substring(3, 1) AndAlso
           DipendentiLicensedCode.ToUpper.Substring(2, 1) = ChiaveUtente.Substring(7, 1) Then

            Me.ConfigurazioniSoftware.CurrentUser.IsLicensedDipendenti = True

        End If

        ' A match of ExtendedLicensedCode at positions 0, 5 and 8 sets IsLicensedMagazzino. The
        ' length test keeps position 8 in range.
        If ChiaveUtente.Length > 8 AndAlso
           ExtendedLicensedCode.ToUpper.Substring(0, 1) = ChiaveUtente.Substring(0, 1) AndAlso
           ExtendedLicensedCode.ToUpper.Substring(1, 1) = ChiaveUtente.Substring(5, 1) AndAlso
           ExtendedLicensedCode.ToUpper.Substring(2, 1) = ChiaveUtente.Substring(8, 1) Then

            Me.ConfigurazioniSoftware.CurrentUser.IsLicensedMagazzino = True

        End If

        ' A match of MagazzinoLicensedCode at positions 10–14 sets IsLicensedExtended. The code
        ' must have 5 letters and the key 15 characters for these Substring calls.
        If ChiaveUtente.Length > 10 AndAlso
           MagazzinoLicensedCode.ToString.ToUpper.Substring(0, 1) = ChiaveUtente.Substring(10, 1) AndAlso
           MagazzinoLicensedCode.ToString.ToUpper.Substring(1, 1) = ChiaveUtente.Substring(11, 1) AndAlso
           MagazzinoLicensedCode.ToString.ToUpper.Substring(2, 1) = ChiaveUtente.Substring(12, 1) AndAlso
           MagazzinoLicensedCode.ToString.ToUpper.Substring(3, 1) = ChiaveUtente.Substring(13, 1) AndAlso
           MagazzinoLicensedCode.ToString.ToUpper.Substring(4, 1) = ChiaveUtente.Substring(14, 1) Then

            Me.ConfigurazioniSoftware.CurrentUser.IsLicensedExtended = True

        End If

        ' A key longer than 10 characters whose tail does not match the extended code is rejected
        ' outright. Otherwise the base positions are checked.
        If Not (ChiaveUtente.Length > 10 AndAlso Not Me.ConfigurazioniSoftware.CurrentUser.IsLicensedExtended) Then

            ' Positions 0, 5 and 8 must match either the module code accepted above or the base
            ' Chiave. The same rule applies to positions 2, 3 and 7 below.
            If Not Me.ConfigurazioniSoftware.CurrentUser.IsLicensedMagazzino Then

                If Not (Chiave.ToString.ToUpper.Substring(0, 1) = ChiaveUtente.Substring(0, 1) AndAlso
                        Chiave.ToString.ToUpper.Substring(5, 1) = ChiaveUtente.Substring(5, 1) AndAlso
                        Chiave.ToString.ToUpper.Substring(8, 1) = ChiaveUtente.Substring(8, 1)) Then

                    'Non è stata ancora licenziata, nè tanto meno registrata.
                    Return False

                End If

            End If

            If Not Me.ConfigurazioniSoftware.CurrentUser.IsLicensedDipendenti Then

                If Not (Chiave.ToString.ToUpper.Substring(2, 1) = ChiaveUtente.Substring(2, 1) AndAlso
                        Chiave.ToString.ToUpper.Substring(3, 1) = ChiaveUtente.Substring(3, 1) AndAlso
                        Chiave.ToString.ToUpper.Substring(7, 1) = ChiaveUtente.Substring(7, 1)) Then

                    'Non è stata ancora licenziata, nè tanto meno registrata.
                    Return False

                End If

            End If

            ' Positions 1, 4, 6 and 9 are always compared with Chiave, so they alone decide the
            ' final result once the module checks pass.
            If Chiave.ToString.ToUpper.Substring(1, 1) = ChiaveUtente.Substring(1, 1) AndAlso
               Chiave.ToString.ToUpper.Substring(4, 1) = ChiaveUtente.Substring(4, 1) AndAlso
               Chiave.ToString.ToUpper.Substring(6, 1) = ChiaveUtente.Substring(6, 1) AndAlso
               Chiave.ToString.ToUpper.Substring(9, 1) = ChiaveUtente.Substring(9, 1) Then

                'Licensed code nella chiave e corretto, il prodotto è licensed
                Return True

            Else

                Return False

            End If

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Evaluates one trial record and sets its Validita, updating and writing the stored dates. It
    ''' is blocked when the clock has not moved past the last access, expired after
    ''' GiorniValiditaTrial days from installation, and otherwise in trial mode with the remaining
    ''' days recomputed.
    ''' </summary>
    Private Sub TestaLicenzaTrial(TrialObject As TrialClass, Optional ByVal ShowMessage As Boolean = True)

        ' ControlloTrial = 1 is written by the clock check below, so once it has been triggered
        ' every later call enters here. The message is shown only when the user is not licensed.
        If TrialObject.ControlloTrial = 1 Then

            If ShowMessage AndAlso Not Me.ConfigurazioniSoftware.CurrentUser.IsLicensed Then

                MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(102) & Environment.NewLine & _
                                Me.ConfigurazioniSoftware.DescrizioniInLingua(103) & Environment.NewLine & Environment.NewLine & _
                                Me.ConfigurazioniSoftware.DescrizioniInLingua(104), Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            TrialObject.Validita = ControlloTrialResult.Disabled

        End If

        ' The current time is read once, so both checks below compare against the same instant.
        Dim DataControllo As DateTime = My.Computer.Clock.LocalTime

        ' Not being later than the last recorded access counts as a clock moved backwards. The
        ' record is marked 1 and written, which makes the block persistent.
        If DataControllo <= Me.ControlStringToData(TrialObject.DataUltimoAccesso, TipoDalmenoControl.DataCorrente) Then

            TrialObject.ControlloTrial = 1
            TrialObject.Write()

            If ShowMessage Then

                MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(102) & Environment.NewLine & _
                                Me.ConfigurazioniSoftware.DescrizioniInLingua(103) & Environment.NewLine & Environment.NewLine & _
                                Me.ConfigurazioniSoftware.DescrizioniInLingua(104), Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Error)

                TrialObject.Validita = ControlloTrialResult.Disabled

            Else

                ' Module checks pass ShowMessage False. Their validity then mirrors the main
                ' Trial, copying its remaining days, so ControllaLicenza must have evaluated Trial
                ' first.
                If Me.ConfigurazioniSoftware.CurrentUser.Trial.Validita = ControlloTrialResult.TrialMode Then

                    TrialObject.GiorniUtilizzoResiduo = Me.ConfigurazioniSoftware.CurrentUser.Trial.GiorniUtilizzoResiduo
                    TrialObject.Validita = ControlloTrialResult.TrialMode

                Else

                    TrialObject.Validita = ControlloTrialResult.Disabled

                End If

            End If

        Else

            ' Expiry is installation time plus GiorniValiditaTrial days. Example: with 30 days, an
            ' installation at 10:00 on the 1st of a 31-day month expires after 10:00 on the 31st.
            If DataControllo > DateAdd(DateInterval.Day, Me.ConfigurazioniSoftware.Constants.Application.GiorniValiditaTrial, Me.ControlStringToData(TrialObject.DataInstallazione, TipoDalmenoControl.DataAttivazione)) Then

                ' The last access is still refreshed on expiry, so the clock-back check keeps a
                ' current reference.
                TrialObject.DataUltimoAccesso = Me.DataToControlString(My.Computer.Clock.LocalTime, TipoDalmenoControl.DataCorrente)
                TrialObject.Write()

                If ShowMessage Then

                    MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(105) & Environment.NewLine & Environment.NewLine & _
                                    Me.ConfigurazioniSoftware.DescrizioniInLingua(104), Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Error)

                    TrialObject.Validita = ControlloTrialResult.Disabled

                Else

                    If Me.ConfigurazioniSoftware.CurrentUser.Trial.Validita = ControlloTrialResult.TrialMode Then

                        TrialObject.GiorniUtilizzoResiduo = Me.ConfigurazioniSoftware.CurrentUser.Trial.GiorniUtilizzoResiduo
                        TrialObject.Validita = ControlloTrialResult.TrialMode

                    Else

                        TrialObject.Validita = ControlloTrialResult.Disabled

                    End If

                End If

            Else

                TrialObject.DataUltimoAccesso = Me.DataToControlString(My.Computer.Clock.LocalTime, TipoDalmenoControl.DataCorrente)
                ' DateDiff counts whole days from today's midnight to the expiry instant. Example:
                ' expiry 11 days and 10 hours away gives 11.
                TrialObject.GiorniUtilizzoResiduo = CInt(DateDiff(DateInterval.Day, Now.Date, DateAdd(DateInterval.Day, Me.ConfigurazioniSoftware.Constants.Application.GiorniValiditaTrial, Me.ControlStringToData(TrialObject.DataInstallazione, TipoDalmenoControl.DataAttivazione))))
                TrialObject.Write()
                TrialObject.Validita = ControlloTrialResult.TrialMode

            End If

        End If

    End Sub

    ''' <summary>
    ''' Encodes each date part by adding a fixed offset and concatenating the decimal strings in a
    ''' kind-specific order. Every offset keeps its part at two digits and the year at four, so the
    ''' result is always 14 characters for four-digit years, which ControlStringToData depends on.
    ''' Example for DataAttivazione: second 9 becomes "29" and month 3 becomes "14".
    ''' </summary>
    Public Function DataToControlString(DataOra As DateTime, Dalmeno As TipoDalmenoControl) As String

        Dim mdValoreControllo As String

        If Dalmeno = TipoDalmenoControl.DataAttivazione Then

            mdValoreControllo = (DataOra.Second + 20).ToString & (DataOra.Month + 11).ToString & (DataOra.Minute + 35).ToString & (DataOra.Day + 24).ToString & (DataOra.Hour + 13).ToString & (DataOra.Year + 251).ToString

        ElseIf Dalmeno = TipoDalmenoControl.DataCorrente Then

            mdValoreControllo = (DataOra.Month + 21).ToString & (DataOra.Second + 21).ToString & (DataOra.Hour + 34).ToString & (DataOra.Year + 301).ToString & (DataOra.Minute + 22).ToString & (DataOra.Day + 20).ToString

        ElseIf Dalmeno = TipoDalmenoControl.DataControlloWeb Then
            mdValoreControllo = (DataOra.Month + 13).ToString & (DataOra.Second + 20).ToString & (DataOra.Year + 131).ToString & (DataOra.Minute + 12).ToString & (DataOra.Day + 10).ToString & (DataOra.Hour + 20).ToString

        ElseIf Dalmeno = TipoDalmenoControl.DataRichiesta Then

            mdValoreControllo = (DataOra.Second + 33).ToString & (DataOra.Day + 22).ToString & (DataOra.Year + 212).ToString & (DataOra.Hour + 15).ToString & (DataOra.Month + 25).ToString & (DataOra.Minute + 30).ToString

        Else

            mdValoreControllo = (DataOra.Second + 31).ToString & (DataOra.Day + 21).ToString & (DataOra.Year + 200).ToString & (DataOra.Hour + 18).ToString & (DataOra.Month + 15).ToString & (DataOra.Minute + 30).ToString

        End If

        Return mdValoreControllo

    End Function

    ''' <summary>
    ''' Inverse of DataToControlString for the same TipoDalmenoControl. It cuts fixed substrings of
    ''' a 14-character string and subtracts the offsets. A shorter or non-numeric string, or the
    ''' wrong kind, makes Substring, Parse or the DateTime constructor throw.
    ''' </summary>
    Public Function ControlStringToData(ControlString As String, Dalmeno As TipoDalmenoControl) As DateTime

        'Usa questa funzione per ricavare la Data vera dalla string cifrata
        'Interruttore Data Attivazione/Data ultimo accesso
        Dim ControllaStringa As String = ControlString
        Dim VeraData As DateTime

        If Dalmeno = TipoDalmenoControl.DataAttivazione Then

            ' Layout: second at 0, month at 2, minute at 4, day at 6, hour at 8, year at 10–13.
            ' For example, a leading "29" yields second 9.
            VeraData = New DateTime(Int32.Parse(ControllaStringa.Substring(10, 4)) - 251, Int32.Parse(ControllaStringa.Substring(2, 2)) - 11, Int32.Parse(ControllaStringa.Substring(6, 2)) - 24, Int32.Parse(ControllaStringa.Substring(8, 2)) - 13, Int32.Parse(ControllaStringa.Substring(4, 2)) - 35, Int32.Parse(ControllaStringa.Substring(0, 2)) - 20, New GregorianCalendar)

        ElseIf Dalmeno = TipoDalmenoControl.DataCorrente Then

            VeraData = New DateTime(Int32.Parse(ControllaStringa.Substring(6, 4)) - 301, Int32.Parse(ControllaStringa.Substring(0, 2)) - 21, Int32.Parse(ControllaStringa.Substring(12, 2)) - 20, Int32.Parse(ControllaStringa.Substring(4, 2)) - 34, Int32.Parse(ControllaStringa.Substring(10, 2)) - 22, Int32.Parse(ControllaStringa.Substring(2, 2)) - 21, New GregorianCalendar)

        ElseIf Dalmeno = TipoDalmenoControl.DataControlloWeb Then

            VeraData = New DateTime(Int32.Parse(ControllaStringa.Substring(4, 4)) - 131, Int32.Parse(ControllaStringa.Substring(0, 2)) - 13, Int32.Parse(ControllaStringa.Substring(10, 2)) - 10, Int32.Parse(ControllaStringa.Substring(12, 2)) - 20, Int32.Parse(ControllaStringa.Substring(8, 2)) - 12, Int32.Parse(ControllaStringa.Substring(2, 2)) - 20, New GregorianCalendar)

        ElseIf Dalmeno = TipoDalmenoControl.DataRichiesta Then

            VeraData = New DateTime(Int32.Parse(ControllaStringa.Substring(4, 4)) - 212, Int32.Parse(ControllaStringa.Substring(10, 2)) - 25, Int32.Parse(ControllaStringa.Substring(2, 2)) - 22, Int32.Parse(ControllaStringa.Substring(8, 2)) - 15, Int32.Parse(ControllaStringa.Substring(12, 2)) - 30, Int32.Parse(ControllaStringa.Substring(0, 2)) - 33, New GregorianCalendar)

        Else

            VeraData = New DateTime(Int32.Parse(ControllaStringa.Substring(4, 4)) - 200, Int32.Parse(ControllaStringa.Substring(10, 2)) - 15, Int32.Parse(ControllaStringa.Substring(2, 2)) - 21, Int32.Parse(ControllaStringa.Substring(8, 2)) - 18, Int32.Parse(ControllaStringa.Substring(12, 2)) - 30, Int32.Parse(ControllaStringa.Substring(0, 2)) - 31, New GregorianCalendar)

        End If

        Return VeraData

    End Function

    ''' <summary>
    ''' Stamps the request date on Trial, fills one row of encrypted user and trial fields under
    ''' fresh Rijndael keys, and writes it with its schema as XML. The file is named after a random
    ''' request number, which is returned.
    ''' </summary>
    Public Function GeneraChiaveLicenzaTest() As String

        ' Set before Trial.Write() below so the stored record includes the request date. It is
        ' decoded again just below.
        Me.ConfigurazioniSoftware.CurrentUser.Trial.DataInvioRichiestaAttivazione = DataToControlString(My.Computer.Clock.LocalTime, TipoDalmenoControl.DataRichiesta)

        Dim dsDatiInvioRichiesta As New DataSet
        Dim dtDatiInvioRichiesta As New DataTable
        Dim drDatiInvioRichiesta As DataRow
        With dtDatiInvioRichiesta.Columns
            .Add("E1a", System.Type.GetType("System.Object"))
            .Add("E2a", System.Type.GetType("System.Object"))
            .Add("E3a", System.Type.GetType("System.Object"))
            .Add("E4a", System.Type.GetType("System.Object"))
            .Add("E5a", System.Type.GetType("System.Object"))
            .Add("E6a", System.Type.GetType("System.Object"))
            .Add("E7a", System.Type.GetType("System.Object"))
            .Add("E8a", System.Type.GetType("System.Object"))
            .Add("E9a", System.Type.GetType("System.Object"))
            .Add("E10a", System.Type.GetType("System.Object"))
            .Add("E11a", System.Type.GetType("System.Object"))

            .Add("E1b", System.Type.GetType("System.Object"))
            .Add("E2b", System.Type.GetType("System.Object"))
            .Add("E3b", System.Type.GetType("System.Object"))
            .Add("E4b", System.Type.GetType("System.Object"))
            .Add("E5b", System.Type.GetType("System.Object"))
            .Add("E6b", System.Type.GetType("System.Object"))
            .Add("E7b", System.Type.GetType("System.Object"))
            .Add("E8b", System.Type.GetType("System.Object"))
        End With
        ' The table holds exactly one row, the single request.
        dtDatiInvioRichiesta.Rows.Add()
        drDatiInvioRichiesta = dtDatiInvioRichiesta.Rows(0)

        ' A new key and IV for every request. They must be assigned to the fields before any
        ' CriptaStringa call, and they travel in E6a.
        myRijndael.GenerateKey()
        myRijndael.GenerateIV()
        key = myRijndael.Key
        IV = myRijndael.IV

        Dim myAsciiEncoding As New ASCIIEncoding
        Dim dtDataInstallazione As DateTime = Me.ControlStringToData(Me.ConfigurazioniSoftware.CurrentUser.Trial.DataInstallazione, TipoDalmenoControl.DataAttivazione)
        Dim dtDataUltimoAccesso As DateTime = Me.ControlStringToData(Me.ConfigurazioniSoftware.CurrentUser.Trial.DataUltimoAccesso, TipoDalmenoControl.DataCorrente)
        Dim dtDataRichiestaAttivazione As DateTime = Me.ControlStringToData(Me.ConfigurazioniSoftware.CurrentUser.Trial.DataInvioRichiestaAttivazione, TipoDalmenoControl.DataRichiesta)

        'dati trial
        drDatiInvioRichiesta("E1a") = CriptaStringa(myAsciiEncoding.GetBytes(dtDataUltimoAccesso.Day & "/" & dtDataUltimoAccesso.Month & "/" & dtDataUltimoAccesso.Year & " " & dtDataUltimoAccesso.Hour & "." & dtDataUltimoAccesso.Minute & "." & dtDataUltimoAccesso.Second))
        drDatiInvioRichiesta("E2a") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.Trial.ControlloTrial.ToString))
        drDatiInvioRichiesta("E3a") = CriptaStringa(myAsciiEncoding.GetBytes(dtDataInstallazione.Day & "/" & dtDataInstallazione.Month & "/" & dtDataInstallazione.Year & " " & dtDataInstallazione.Hour & "." & dtDataInstallazione.Minute & "." & dtDataInstallazione.Second))
        drDatiInvioRichiesta("E4a") = CriptaStringa(myAsciiEncoding.GetBytes(dtDataRichiestaAttivazione.Day & "/" & dtDataRichiestaAttivazione.Month & "/" & dtDataRichiestaAttivazione.Year & " " & dtDataRichiestaAttivazione.Hour & "." & dtDataRichiestaAttivazione.Minute & "." & dtDataRichiestaAttivazione.Second))
        ' Holds the key and IV concatenated and scrambled by CriptaChiavi, not encrypted.
        drDatiInvioRichiesta("E6a") = CriptaChiavi(key, IV)

        Me.ConfigurazioniSoftware.CurrentUser.Trial.Write()

        'dati utente
        drDatiInvioRichiesta("E5a") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.PartitaIva))
        drDatiInvioRichiesta("E8b") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.CodiceFiscale))
        drDatiInvioRichiesta("E7a") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.Provincia))
        drDatiInvioRichiesta("E8a") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.RagioneSociale))
        drDatiInvioRichiesta("E9a") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.CAP))
        drDatiInvioRichiesta("E10a") = CriptaStringa(myAsciiEncoding.GetBytes(My.Computer.Info.OSFullName))
        drDatiInvioRichiesta("E11a") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.Indirizzo))
        drDatiInvioRichiesta("E1b") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.Telefono))
        drDatiInvioRichiesta("E2b") = CriptaStringa(myAsciiEncoding.GetBytes(My.Computer.Info.OSVersion))
        drDatiInvioRichiesta("E3b") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.Mail))
        drDatiInvioRichiesta("E4b") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.Nazione))
        drDatiInvioRichiesta("E5b") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.Fax))
        drDatiInvioRichiesta("E6b") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.Richieste))
        drDatiInvioRichiesta("E7b") = CriptaStringa(myAsciiEncoding.GetBytes(Me.ConfigurazioniSoftware.CurrentUser.Citta))

        ' Each loop repeats until the string has exactly the required length. Results of the wrong
        ' length, such as ones with a minus sign or fractional digits, are simply redrawn.
        Dim valore As New Random()
        Dim PrimoNumero As String = String.Empty
        Dim SecondoNumero As String = String.Empty
        Dim TerzoNumero As String = String.Empty

        While PrimoNumero.Length <> 6
            PrimoNumero = ((Math.Round(valore.NextDouble, 6) * 1000000) + My.Computer.Clock.LocalTime.Hour - My.Computer.Clock.LocalTime.Month - My.Computer.Clock.LocalTime.Minute + My.Computer.Clock.LocalTime.Day).ToString
        End While
        While SecondoNumero.Length <> 2
            SecondoNumero = ((Math.Round(valore.NextDouble, 2) * 100) - My.Computer.Clock.LocalTime.Month + My.Computer.Clock.LocalTime.Minute).ToString
        End While
        While TerzoNumero.Length <> 3
            TerzoNumero = ((Math.Round(valore.NextDouble, 3) * 1000) + My.Computer.Clock.LocalTime.Hour - My.Computer.Clock.LocalTime.Day).ToString
        End While

        ' Six digits, "02", two digits, "01", three digits: 15 characters in all.
        Dim StringaRichiesta As String = PrimoNumero & "02" & SecondoNumero & "01" & TerzoNumero

        dsDatiInvioRichiesta.Tables.Add(dtDatiInvioRichiesta)
        ' The name is appended directly to PercorsoFilesXML, so that path must already end with a
        ' separator.
        dsDatiInvioRichiesta.WriteXml(Me.ConfigurazioniSoftware.PercorsoFilesXML & StringaRichiesta & ".xml", XmlWriteMode.WriteSchema)

        Return StringaRichiesta

    End Function

    ''' <summary>
    ''' Encrypts the bytes in one call with a new encryptor built from the shared Rijndael and the
    ''' current key and IV fields. TransformFinalBlock applies the algorithm's padding.
    ''' </summary>
    Private Function CriptaStringa(sourceBytes As Byte()) As Byte()

        Dim transform As ICryptoTransform = myRijndael.CreateEncryptor(key, IV)

        Dim cipherBytes As Byte() = New Byte(sourceBytes.Length) {}

        cipherBytes = sourceBytes

        Return transform.TransformFinalBlock(cipherBytes, 0, cipherBytes.Length)

    End Function

    ''' <summary>
    ''' Packs Key followed by IV into one array, then applies a fixed sequence of swaps. Indices
    ''' reach 41, so the combined length must be at least 42. The sequence touches some positions
    ''' more than once, so undoing it requires replaying the swaps in reverse order.
    ''' </summary>
    Private Function CriptaChiavi(ByVal Key As Array, ByVal IV As Array) As Array

        Dim bytes As Byte() = New Byte(Key.Length + IV.Length - 1) {}
        Dim b1 As Byte, b2 As Byte
        Dim i As Integer = 0
        For Each b1 In Key
            bytes(i) = b1
            i += 1
        Next b1
        For Each b2 In IV
            bytes(i) = b2
            i += 1
        Next b2
        b1 = bytes(31) : bytes(31) = bytes(6) : bytes(6) = b1
        b1 = bytes(21) : bytes(21) = bytes(3) : bytes(3) = b1
        b1 = bytes(31) : bytes(31) = bytes(15) : bytes(15) = b1
        b1 = bytes(31) : bytes(31) = bytes(41) : bytes(41) = b1
        b1 = bytes(29) : bytes(29) = bytes(2) : bytes(2) = b1
        b1 = bytes(12) : bytes(12) = bytes(3) : bytes(3) = b1
        b1 = bytes(15) : bytes(15) = bytes(25) : bytes(25) = b1
        b1 = bytes(18) : bytes(18) = bytes(25) : bytes(25) = b1
        b1 = bytes(33) : bytes(33) = bytes(7) : bytes(7) = b1
        Return bytes

    End Function

End Class
