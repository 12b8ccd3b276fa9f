''' <summary>
''' Holds the registered user's company and owner details plus outgoing-mail settings, and saves
''' them to one XML file in the configured XML folder. Read fills the profile from that file's first
''' table, then calls ReadEmailSend, which decrypts the mail settings from the second table. Write
''' rebuilds both tables from the current properties and overwrites the file. Mail settings are
''' encrypted with the shared Rijndael instance using the per-instance key and IV fields. The key
''' and IV are stored in column B1C after a fixed byte shuffle that DecriptaChiavi reverses.
''' ConfigurazioniSoftware must be assigned before any of these calls, because every path and file
''' name comes from it.
''' </summary>
Public Class User

    ''' <summary>
    ''' Source of every path used by this class. FileArchivio and Read dereference it without a
    ''' check, so it must be set before either is used.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles

    ''' <summary>
    ''' Key and IV used by CriptaStringa and DecriptaStringa. Write fills them with freshly
    ''' generated values. ReadEmailSend sizes them from myRijndael, and DecriptaChiavi then
    ''' overwrites their contents byte by byte.
    ''' </summary>
    Private key() As Byte
    Private IV() As Byte
    Private ReadOnly textConverter As New System.Text.UTF8Encoding

    ''' <summary>
    ''' Shared by all instances. Its current Key and IV are not used directly for encryption,
    ''' because every transform is created from the explicit key and IV fields; its mode, padding
    ''' and sizes still apply.
    ''' </summary>
    Private Shared myRijndael As New System.Security.Cryptography.RijndaelManaged

    ''' <summary>
    ''' Appended to PercorsoFilesXML with no separator, so that path must already end with one; for
    ''' example "C:\Dati\" gives "C:\Dati\DatiUtente.xml".
    ''' </summary>
    Private ReadOnly NomeXml As String = "DatiUtente.xml"

    Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property
    ''' <summary>
    ''' Full path of the profile file, read by Read and ReadEmailSend and overwritten by Write.
    ''' </summary>
    Public ReadOnly Property FileArchivio As String
        Get
            Return ConfigurazioniSoftware.PercorsoFilesXML & NomeXml
        End Get
    End Property

    ''' <summary>
    ''' Points each trial and licence object at its file before anything else, so their file names
    ''' are set even when no profile file exists. Then loads the profile if the file is present and
    ''' sets HasData to match.
    ''' </summary>
    Public Sub Read()

        Trial.FileName = ConfigurazioniSoftware.FileTrial
        License.FileName = ConfigurazioniSoftware.FileLicenza

        TrialExtended.FileName = ConfigurazioniSoftware.FileTrialExtended
        LicenseExtended.FileName = ConfigurazioniSoftware.FileLicenzaExtended

        TrialDipendenti.FileName = ConfigurazioniSoftware.FileTrialDipendenti
        LicenseDipendenti.FileName = ConfigurazioniSoftware.FileLicenzaDipendenti

        TrialMagazzino.FileName = ConfigurazioniSoftware.FileTrialMagazzino
        LicenseMagazzino.FileName = ConfigurazioniSoftware.FileLicenzaMagazzino

        ' When the file is missing, every profile and mail property keeps its current value and
        ' only HasData is cleared.
        If FunzioniFiles.File.TestaEsistenza(FileArchivio) = True Then

            Dim dtElenco As New DataTable

            ' Values are later looked up by these column names, so they must match the names Write
            ' uses for the profile table.
            With dtElenco.Columns
                .Add("Mail", GetType(String))

                .Add("CodiceFiscale", GetType(String))
                .Add("NomeAzienda", GetType(String))
                .Add("PartitaIva", GetType(String))
                .Add("Telefono", GetType(String))
                .Add("Fax", GetType(String))
                .Add("Indirizzo", GetType(String))
                .Add("CAP", GetType(String))
                .Add("Citta", GetType(String))
                .Add("Provincia", GetType(String))
                .Add("Nazione", GetType(String))
                .Add("SitoWeb", GetType(String))
                .Add("PEC", GetType(String))
                .Add("Richieste", GetType(String))

                .Add("TitolareCognomeNome", GetType(String))
                .Add("TitolareLuogoNascita", GetType(String))
                .Add("TitolareDataNascita", GetType(Date))
                .Add("TitolareResidenza", GetType(String))
                .Add("TitolareCodiceFiscale", GetType(String))

                .Add("ETS", GetType(DataTable))

            End With

            Dim ListaAppoggio As New List(Of DataTable)
            ListaAppoggio.Add(dtElenco)

            ' Receives the table list and the file path. The next line reads Rows(0), so dtElenco
            ' must come back with at least one row or an exception is thrown.
            ConfigurazioniSoftware.FastOpenXml(ListaAppoggio, FileArchivio)

            ' Only the first row is read; the file holds a single profile.
            Dim rwDati As DataRow = dtElenco.Rows(0)

            With rwDati
                ' Every text column follows the same rule: DBNull becomes an empty string, and any
                ' other value becomes its text.
                If IsDBNull(rwDati.Item("Mail")) = False Then
                    Mail = rwDati.Item("Mail").ToString
                Else
                    Mail = String.Empty
                End If

                If IsDBNull(rwDati.Item("CodiceFiscale")) = False Then
                    CodiceFiscale = rwDati.Item("CodiceFiscale").ToString
                Else
                    CodiceFiscale = String.Empty
                End If

                ' The column is named NomeAzienda in the file but maps to the RagioneSociale
                ' property, in both Read and Write.
                If IsDBNull(rwDati.Item("NomeAzienda")) = False Then
                    RagioneSociale = rwDati.Item("NomeAzienda").ToString
                Else
                    RagioneSociale = String.Empty
                End If
                If IsDBNull(rwDati.Item("PartitaIva")) = False Then
                    PartitaIva = rwDati.Item("PartitaIva").ToString
                Else
                    PartitaIva = String.Empty
                End If
                If IsDBNull(rwDati.Item("Telefono")) = False Then
                    Telefono = rwDati.Item("Telefono").ToString
                Else
                    Telefono = String.Empty
                End If
                If IsDBNull(rwDati.Item("Fax")) = False Then
                    Fax = rwDati.Item("Fax").ToString
                Else
                    Fax = String.Empty
                End If
                If IsDBNull(rwDati.Item("Indirizzo")) = False Then
                    Indirizzo = rwDati.Item("Indirizzo").ToString
                Else
                    Indirizzo = String.Empty
                End If
                If IsDBNull(rwDati.Item("CAP")) = False Then
                    CAP = rwDati.Item("CAP").ToString
                Else
                    CAP = String.Empty
                End If
                If IsDBNull(rwDati.Item("Citta")) = False Then
                    Citta = rwDati.Item("Citta").ToString
                Else
                    Citta = String.Empty
                End If
                If IsDBNull(rwDati.Item("Provincia")) = False Then
                    Provincia = rwDati.Item("Provincia").ToString
                Else
                    Provincia = String.Empty
                End If
                If IsDBNull(rwDati.Item("Nazione")) = False Then
                    Nazione = rwDati.Item("Nazione").ToString
                Else
                    Nazione = String.Empty
                End If
                If IsDBNull(rwDati.Item("SitoWeb")) = False Then
                    SitoWeb = rwDati.Item("SitoWeb").ToString
                Else
                    SitoWeb = String.Empty
                End If
                If IsDBNull(rwDati.Item("PEC")) = False Then
                    PEC = rwDati.Item("PEC").ToString
                Else
                    PEC = String.Empty
                End If
                If IsDBNull(rwDati.Item("Richieste")) = False Then
                    Richieste = rwDati.Item("Richieste").ToString
                Else
                    Richieste = String.Empty
                End If

                If IsDBNull(rwDati.Item("TitolareCognomeNome")) = False Then
                    TitolareCognomeNome = rwDati.Item("TitolareCognomeNome").ToString
                Else
                    TitolareCognomeNome = String.Empty
                End If
                If IsDBNull(rwDati.Item("TitolareLuogoNascita")) = False Then
                    TitolareLuogoNascita = rwDati.Item("TitolareLuogoNascita").ToString
                Else
                    TitolareLuogoNascita = String.Empty
                End If
                ' The date column is cast directly. A null date maps to Date.MinValue, which is
                ' also the property's starting value.
                If IsDBNull(rwDati.Item("TitolareDataNascita")) = False Then
                    TitolareDataNascita = DirectCast(rwDati.Item("TitolareDataNascita"), Date)
                Else
                    TitolareDataNascita = Date.MinValue
                End If
                If IsDBNull(rwDati.Item("TitolareResidenza")) = False Then
                    TitolareResidenza = rwDati.Item("TitolareResidenza").ToString
                Else
                    TitolareResidenza = String.Empty
                End If
                If IsDBNull(rwDati.Item("TitolareCodiceFiscale")) = False Then
                    TitolareCodiceFiscale = rwDati.Item("TitolareCodiceFiscale").ToString
                Else
                    TitolareCodiceFiscale = String.Empty
                End If

            End With

            dtElenco.Dispose()

            ' Mail settings are loaded only after the profile is filled. If they come from the
            ' file in the local application data folder, the Write call inside ReadEmailSend saves
            ' this freshly loaded profile together with them.
            ReadEmailSend()

            ' Reached only when the file exists and the whole load completed without throwing.
            HasData = True

        Else

            HasData = False

        End If

    End Sub

    ''' <summary>
    ''' If the file at FileOld exists, it takes priority. Its settings are read, saved into
    ''' FileArchivio by Write with a new key, and then the file is deleted, so later calls take the
    ''' second branch. Otherwise the key table of FileArchivio is decrypted. If neither file exists,
    ''' nothing changes.
    ''' </summary>
    Public Sub ReadEmailSend()

        Dim dsAppoggio As New DataSet
        Dim dtAppoggio As New DataTable

        Dim FileOld As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\sfcstw.dll"

        ' Gives key and IV arrays of the algorithm's current sizes. DecriptaChiavi fills them by
        ' position, so these lengths decide where the stored key ends and the IV starts.
        key = myRijndael.Key
        IV = myRijndael.IV

        If FunzioniFiles.File.TestaEsistenza(FileOld) Then

            With dsAppoggio
                ' In this file the encrypted columns are expected in the first table, with no
                ' profile table before them.
                .ReadXml(FileOld)
                dtAppoggio = .Tables(0)
            End With

            dsAppoggio.Tables.Clear()
            dsAppoggio.Dispose()

            Dim rwDati As DataRow = dtAppoggio.Rows(0)

            ' Key and IV must be restored before any DecriptaStringa call, because decryption
            ' creates its transform from them.
            DecriptaChiavi(rwDati.Item("B1C"))

            EmailSend_Dominio = textConverter.GetString(DecriptaStringa(rwDati.Item("B1B")))
            EmailSend_Username = textConverter.GetString(DecriptaStringa(rwDati.Item("B1D")))
            EmailSend_Password = textConverter.GetString(DecriptaStringa(rwDati.Item("B1A")))
            EmailSend_Sender = textConverter.GetString(DecriptaStringa(rwDati.Item("B1E")))

            ' A1C and A1P may be missing from this file; when a column is absent, the current
            ' property value is kept. CBool parses the text that Write produced with CStr, such as
            ' "True".
            If dtAppoggio.Columns.Contains("A1C") Then EmailSend_IsPostaCertificata = CBool(textConverter.GetString(DecriptaStringa(rwDati.Item("A1C"))))
            If dtAppoggio.Columns.Contains("A1P") Then EmailSend_Porta = CInt(textConverter.GetString(DecriptaStringa(rwDati.Item("A1P"))))

            ' Write generates a fresh key and IV and re-encrypts every setting into FileArchivio.
            ' It overwrites that file along with the profile table built from the current
            ' properties.
            Write()

            dtAppoggio.Dispose()

            ' Deleted only after Write returns. If anything earlier throws, the file stays in
            ' place and is read again on the next call.
            FunzioniFiles.File.Delete(FileOld)


        ElseIf FunzioniFiles.File.TestaEsistenza(FileArchivio) Then

            Dim ListaAppoggio As New List(Of DataTable)
            ListaAppoggio.Add(dtAppoggio)

            ' Receives dtAppoggio, which stays the table used below unless the DataSet read finds
            ' a second table.
            ConfigurazioniSoftware.FastOpenXml(ListaAppoggio, FileArchivio)

            With dsAppoggio
                .ReadXml(FileArchivio)

                ' Write stores the profile first and the key table second. When a second table
                ' exists, it replaces dtAppoggio.
                If .Tables.Count > 1 Then
                    dtAppoggio = .Tables(1)
                End If

            End With

            dsAppoggio.Tables.Clear()
            dsAppoggio.Dispose()

            ' Assumes the key table has at least one row; an empty table throws here.
            Dim rwDati As DataRow = dtAppoggio.Rows(0)

            ' A null B1C means no key was stored, so every mail setting keeps its current value.
            ' Otherwise each column is decrypted only when it is not null.
            If IsDBNull(rwDati.Item("B1C")) = False Then

                DecriptaChiavi(rwDati.Item("B1C"))

                If IsDBNull(rwDati.Item("B1A")) = False Then EmailSend_Password = textConverter.GetString(DecriptaStringa(rwDati.Item("B1A")))
                If IsDBNull(rwDati.Item("B1B")) = False Then EmailSend_Dominio = textConverter.GetString(DecriptaStringa(rwDati.Item("B1B")))
                If IsDBNull(rwDati.Item("B1D")) = False Then EmailSend_Username = textConverter.GetString(DecriptaStringa(rwDati.Item("B1D")))
                If IsDBNull(rwDati.Item("B1E")) = False Then EmailSend_Sender = textConverter.GetString(DecriptaStringa(rwDati.Item("B1E")))
                If IsDBNull(rwDati.Item("A1C")) = False Then EmailSend_IsPostaCertificata = CBool(textConverter.GetString(DecriptaStringa(rwDati.Item("A1C"))))
                If IsDBNull(rwDati.Item("A1P")) = False Then EmailSend_Porta = CInt(textConverter.GetString(DecriptaStringa(rwDati.Item("A1P"))))

            End If

        End If

    End Sub

    ''' <summary>
    ''' Overwrites FileArchivio with two tables: the profile built from the current properties, then
    ''' the mail settings encrypted under a newly generated key and IV. Marks HasData when done.
    ''' </summary>
    Public Sub Write()

        Dim dsAppoggio As New DataSet
        Dim dsInutile As New DataSet

        Dim dtElenco As New DataTable
        Dim dtChiavi As New DataTable

        ' Read looks values up by these names, so renaming a column here without changing Read
        ' breaks loading of that field.
        With dtElenco.Columns

            .Add("Mail", GetType(String))
            .Add("CodiceFiscale", GetType(String))
            .Add("NomeAzienda", GetType(String))
            .Add("PartitaIva", GetType(String))
            .Add("Telefono", GetType(String))
            .Add("Fax", GetType(String))
            .Add("Indirizzo", GetType(String))
            .Add("CAP", GetType(String))
            .Add("Citta", GetType(String))
            .Add("Provincia", GetType(String))
            .Add("Nazione", GetType(String))
            .Add("SitoWeb", GetType(String))
            .Add("PEC", GetType(String))
            .Add("Richieste", GetType(String))

            .Add("TitolareCognomeNome", GetType(String))
            .Add("TitolareDataNascita", GetType(Date))
            .Add("TitolareLuogoNascita", GetType(String))
            .Add("TitolareResidenza", GetType(String))
            .Add("TitolareCodiceFiscale", GetType(String))

        End With

        Dim rwDati As DataRow = dtElenco.Rows.Add()

        With rwDati

            .Item("Mail") = Mail
            .Item("CodiceFiscale") = CodiceFiscale
            .Item("NomeAzienda") = RagioneSociale
            .Item("PartitaIva") = PartitaIva
            .Item("Telefono") = Telefono
            .Item("Fax") = Fax
            .Item("Indirizzo") = Indirizzo
            .Item("CAP") = CAP
            .Item("Citta") = Citta
            .Item("Provincia") = Provincia
            .Item("Nazione") = Nazione
            .Item("SitoWeb") = SitoWeb
            .Item("PEC") = PEC
            .Item("Richieste") = Richieste

            .Item("TitolareCognomeNome") = TitolareCognomeNome
            .Item("TitolareDataNascita") = TitolareDataNascita
            .Item("TitolareLuogoNascita") = TitolareLuogoNascita
            .Item("TitolareResidenza") = TitolareResidenza
            .Item("TitolareCodiceFiscale") = TitolareCodiceFiscale

        End With

        ' A new key and IV are generated on every save, so the stored ciphertext changes even when
        ' the settings do not. They must be copied into key and IV before CriptaStringa runs,
        ' because CriptaStringa reads those fields.
        myRijndael.GenerateKey()
        myRijndael.GenerateIV()

        key = myRijndael.Key
        IV = myRijndael.IV

        With dtChiavi
            With .Columns

                .Add("B1A", GetType(Object))
                .Add("B1B", GetType(Object))
                ' B1C holds the shuffled key material as a byte array. The other columns hold the
                ' encrypted byte arrays returned by CriptaStringa.
                .Add("B1C", GetType(Byte()))
                .Add("B1D", GetType(Object))
                .Add("B1E", GetType(Object))
                .Add("A1C", GetType(Object))
                .Add("A1P", GetType(Object))
            End With

            rwDati = .Rows.Add()

            ' Each value is turned into UTF-8 bytes and then encrypted. DecriptaStringa plus
            ' GetString in ReadEmailSend reverses this.
            rwDati.Item("B1A") = CriptaStringa(textConverter.GetBytes(EmailSend_Password))
            rwDati.Item("B1B") = CriptaStringa(textConverter.GetBytes(EmailSend_Dominio))
            ' Stores key followed by IV, shuffled by CriptaChiavi. ReadEmailSend must run
            ' DecriptaChiavi on this column before decrypting any other column.
            rwDati.Item("B1C") = CriptaChiavi(key, IV)
            rwDati.Item("B1D") = CriptaStringa(textConverter.GetBytes(EmailSend_Username))
            rwDati.Item("B1E") = CriptaStringa(textConverter.GetBytes(EmailSend_Sender))
            ' The flag and the port are stored as text. For example, port 587 becomes "587", is
            ' encrypted here, and is parsed back with CInt when read.
            rwDati.Item("A1C") = CriptaStringa(textConverter.GetBytes(CStr(EmailSend_IsPostaCertificata)))
            rwDati.Item("A1P") = CriptaStringa(textConverter.GetBytes(CStr(EmailSend_Porta)))

        End With

        dsAppoggio.Tables.Add(dtElenco)
        dsAppoggio.Tables.Add(dtChiavi)
        ' WriteSchema embeds the column types, so the date and byte-array columns keep their types
        ' when the file is read back. The table order matches the Tables(1) lookup in
        ' ReadEmailSend.
        dsAppoggio.WriteXml(FileArchivio, XmlWriteMode.WriteSchema)

        dtElenco.Dispose()
        dtChiavi.Dispose()

        ' Set after the write, so a failed write leaves HasData unchanged.
        HasData = True

    End Sub

    ''' <summary>
    ''' Decrypts the whole array in a single TransformFinalBlock, using the key and IV fields with
    ''' the shared algorithm's mode and padding. Callers convert the result to text with UTF-8. A
    ''' wrong key or damaged data can make the transform throw.
    ''' </summary>
    Private Function DecriptaStringa(ByVal EncryptArray() As Byte) As Byte()

        Dim decryptor As System.Security.Cryptography.ICryptoTransform = myRijndael.CreateDecryptor(key, IV)
        Dim sourceBytes(EncryptArray.Length) As Byte
        sourceBytes = EncryptArray

        Return decryptor.TransformFinalBlock(sourceBytes, 0, sourceBytes.Length)

    End Function

    ''' <summary>
    ''' Encrypts in a single TransformFinalBlock. With the algorithm's default padding, the output
    ''' is rounded up to whole blocks; for example, 5 UTF-8 bytes become one 16-byte block, and an
    ''' empty string still yields one block.
    ''' </summary>
    Private Function CriptaStringa(ByVal sourceBytes() As Byte) As Byte()

        Dim encryptor As System.Security.Cryptography.ICryptoTransform = myRijndael.CreateEncryptor(key, IV)
        Dim encryptArray(sourceBytes.Length) As Byte
        encryptArray = sourceBytes

        Return encryptor.TransformFinalBlock(encryptArray, 0, encryptArray.Length)

    End Function

    ''' <summary>
    ''' Joins the key field's bytes, followed by IVArray's bytes, into one array of key.Length +
    ''' IV.Length bytes, then applies a fixed sequence of twelve swaps. The highest index touched is
    ''' 41, so the combined length must be at least 42 bytes.
    ''' </summary>
    Private Function CriptaChiavi(ByVal KeyArray As System.Array, ByVal IVArray As System.Array) As System.Array

        Dim ArrayTotale(key.Length + IV.Length - 1) As Byte

        Dim c As Integer = 0

        For Each myByte As Byte In key
            ArrayTotale(c) = myByte
            c += 1
        Next

        For Each myByte As Byte In IVArray
            ArrayTotale(c) = myByte
            c += 1
        Next

        Dim pippo As Byte

        ' Several swaps reuse the same positions (1, 2, 15, 18, 21, 23, 32, 37, 41), so their
        ' order matters. DecriptaChiavi depends on undoing them in exactly the reverse sequence.
        pippo = ArrayTotale(18)
        ArrayTotale(18) = ArrayTotale(2)
        ArrayTotale(2) = pippo

        pippo = ArrayTotale(21)
        ArrayTotale(21) = ArrayTotale(18)
        ArrayTotale(18) = pippo

        pippo = ArrayTotale(24)
        ArrayTotale(24) = ArrayTotale(15)
        ArrayTotale(15) = pippo

        pippo = ArrayTotale(15)
        ArrayTotale(15) = ArrayTotale(37)
        ArrayTotale(37) = pippo

        pippo = ArrayTotale(37)
        ArrayTotale(37) = ArrayTotale(2)
        ArrayTotale(2) = pippo

        pippo = ArrayTotale(33)
        ArrayTotale(33) = ArrayTotale(16)
        ArrayTotale(16) = pippo

        pippo = ArrayTotale(4)
        ArrayTotale(4) = ArrayTotale(23)
        ArrayTotale(23) = pippo

        pippo = ArrayTotale(32)
        ArrayTotale(32) = ArrayTotale(23)
        ArrayTotale(23) = pippo

        pippo = ArrayTotale(21)
        ArrayTotale(21) = ArrayTotale(11)
        ArrayTotale(11) = pippo

        pippo = ArrayTotale(41)
        ArrayTotale(41) = ArrayTotale(32)
        ArrayTotale(32) = pippo

        pippo = ArrayTotale(41)
        ArrayTotale(41) = ArrayTotale(1)
        ArrayTotale(1) = pippo

        pippo = ArrayTotale(2)
        ArrayTotale(2) = ArrayTotale(1)
        ArrayTotale(1) = pippo

        Return ArrayTotale

    End Function

    ''' <summary>
    ''' Reverses CriptaChiavi by applying the same twelve swaps in reverse order, then copies the
    ''' bytes by position into key and then IV. The incoming array is modified in place, and key and
    ''' IV must already have their final lengths.
    ''' </summary>
    Private Sub DecriptaChiavi(ByVal ChiaveCriptata() As Byte)

        Dim pippo As Byte

        ' This first swap undoes the last swap of CriptaChiavi (positions 2 and 1); each following
        ' swap undoes the previous one there, ending with the swap of 18 and 2.
        pippo = ChiaveCriptata(2)
        ChiaveCriptata(2) = ChiaveCriptata(1)
        ChiaveCriptata(1) = pippo

        pippo = ChiaveCriptata(41)
        ChiaveCriptata(41) = ChiaveCriptata(1)
        ChiaveCriptata(1) = pippo

        pippo = ChiaveCriptata(41)
        ChiaveCriptata(41) = ChiaveCriptata(32)
        ChiaveCriptata(32) = pippo

        pippo = ChiaveCriptata(21)
        ChiaveCriptata(21) = ChiaveCriptata(11)
        ChiaveCriptata(11) = pippo

        pippo = ChiaveCriptata(32)
        ChiaveCriptata(32) = ChiaveCriptata(23)
        ChiaveCriptata(23) = pippo

        pippo = ChiaveCriptata(4)
        ChiaveCriptata(4) = ChiaveCriptata(23)
        ChiaveCriptata(23) = pippo

        pippo = ChiaveCriptata(33)
        ChiaveCriptata(33) = ChiaveCriptata(16)
        ChiaveCriptata(16) = pippo

        pippo = ChiaveCriptata(37)
        ChiaveCriptata(37) = ChiaveCriptata(2)
        ChiaveCriptata(2) = pippo

        pippo = ChiaveCriptata(15)
        ChiaveCriptata(15) = ChiaveCriptata(37)
        ChiaveCriptata(37) = pippo

        pippo = ChiaveCriptata(24)
        ChiaveCriptata(24) = ChiaveCriptata(15)
        ChiaveCriptata(15) = pippo

        pippo = ChiaveCriptata(21)
        ChiaveCriptata(21) = ChiaveCriptata(18)
        ChiaveCriptata(18) = pippo

        pippo = ChiaveCriptata(18)
        ChiaveCriptata(18) = ChiaveCriptata(2)
        ChiaveCriptata(2) = pippo

        ' Fills key first, then IV. For example, with a 32-byte key and a 16-byte IV, bytes 0–31
        ' go to key and bytes 32–47 go to IV. The loop stops after byte 47 even if the array is
        ' longer.
        Dim c As Integer = 0
        For Each myByte In ChiaveCriptata

            If c > key.Length - 1 Then

                ' The IV index restarts at zero once the key is full; for example, with a 32-byte
                ' key, c = 32 writes IV(0).
                IV(c - key.Length) = myByte

            Else

                key(c) = myByte

            End If

            c += 1

            If c = key.Length + IV.Length Then Exit For

        Next

    End Sub

    ''' <summary>
    ''' Read sets this to true when the profile file exists and to false when it does not. Write
    ''' sets it to true after saving.
    ''' </summary>
    Private _HasData As Boolean = False
    Property HasData() As Boolean
        Get
            Return _HasData
        End Get
        Set(ByVal value As Boolean)
            If value <> _HasData Then

                _HasData = value

            End If
        End Set
    End Property

    ''' <summary>
    ''' The licence flags start false; each setter assigns only when the value actually changes.
    ''' </summary>
    Private _IsLicensed As Boolean = False
    Property IsLicensed() As Boolean
        Get
            Return _IsLicensed
        End Get
        Set(ByVal value As Boolean)

            If value <> _IsLicensed Then

                _IsLicensed = value

            End If

        End Set
    End Property

    Private _IsLicensedExtended As Boolean = False
    Property IsLicensedExtended() As Boolean
        Get
            Return _IsLicensedExtended
        End Get
        Set(ByVal value As Boolean)

            If value <> _IsLicensedExtended Then

                _IsLicensedExtended = value

            End If

        End Set
    End Property

    Private _IsLicensedDipendenti As Boolean = False
    Property IsLicensedDipendenti() As Boolean
        Get
            Return _IsLicensedDipendenti
        End Get
        Set(ByVal value As Boolean)

            If value <> _IsLicensedDipendenti Then

                _IsLicensedDipendenti = value

            End If

        End Set
    End Property

    Private _IsLicensedMagazzino As Boolean = False
    Property IsLicensedMagazzino() As Boolean
        Get
            Return _IsLicensedMagazzino
        End Get
        Set(ByVal value As Boolean)

            If value <> _IsLicensedMagazzino Then

                _IsLicensedMagazzino = value

            End If

        End Set
    End Property

    ''' <summary>
    ''' The licence and trial objects are created with the instance and never replaced. Read only
    ''' points their FileName at the paths in ConfigurazioniSoftware.
    ''' </summary>
    Private _License As New LicenseClass
    ReadOnly Property License() As LicenseClass
        Get
            Return _License
        End Get
    End Property

    Private _LicenseExtended As New LicenseClass
    ReadOnly Property LicenseExtended() As LicenseClass
        Get
            Return _LicenseExtended
        End Get
    End Property


    Private _LicenseDipendenti As New LicenseClass
    ReadOnly Property LicenseDipendenti() As LicenseClass
        Get
            Return _LicenseDipendenti
        End Get
    End Property

    Private _LicenseMagazzino As New LicenseClass
    ReadOnly Property LicenseMagazzino() As LicenseClass
        Get
            Return _LicenseMagazzino
        End Get
    End Property

    Private _Trial As New TrialClass
    ReadOnly Property Trial() As TrialClass
        Get
            Return _Trial
        End Get
    End Property

    Private _TrialExtended As New TrialClass
    ReadOnly Property TrialExtended() As TrialClass
        Get
            Return _TrialExtended
        End Get
    End Property

    Private _TrialDipendenti As New TrialClass
    ReadOnly Property TrialDipendenti() As TrialClass
        Get
            Return _TrialDipendenti
        End Get
    End Property

    Private _TrialMagazzino As New TrialClass
    ReadOnly Property TrialMagazzino() As TrialClass
        Get
            Return _TrialMagazzino
        End Get
    End Property

    ''' <summary>
    ''' The setter assigns only when the value differs. VB string comparison treats Nothing as equal
    ''' to an empty string, so assigning Nothing to an empty field leaves it empty.
    ''' </summary>
    Private _Mail As String = String.Empty

    Property Mail() As String
        Get
            Return _Mail
        End Get
        Set(ByVal value As String)

            If value <> _Mail Then _Mail = value

        End Set
    End Property

    Private _PEC As String = String.Empty
    Property PEC() As String
        Get
            Return _PEC
        End Get
        Set(ByVal value As String)

            If value <> _PEC Then _PEC = value

        End Set
    End Property

    Private _CodiceFiscale As String = String.Empty

    Property CodiceFiscale() As String
        Get
            Return _CodiceFiscale
        End Get
        Set(ByVal value As String)

            If value <> _CodiceFiscale Then _CodiceFiscale = value

        End Set
    End Property

    Private _RagioneSociale As String = String.Empty

    Property RagioneSociale() As String
        Get
            Return _RagioneSociale
        End Get
        Set(ByVal value As String)

            If value <> _RagioneSociale Then _RagioneSociale = value

        End Set
    End Property

    Private _PartitaIva As String = String.Empty

    Property PartitaIva() As String
        Get
            Return _PartitaIva
        End Get
        Set(ByVal value As String)

            If value <> _PartitaIva Then _PartitaIva = value

        End Set
    End Property

    Private _Telefono As String = String.Empty

    Property Telefono() As String
        Get
            Return _Telefono
        End Get
        Set(ByVal value As String)

            If value <> _Telefono Then _Telefono = value

        End Set
    End Property

    Private _Fax As String = String.Empty

    Property Fax() As String
        Get
            Return _Fax
        End Get
        Set(ByVal value As String)

            If value <> _Fax Then _Fax = value

        End Set
    End Property

    Private _Indirizzo As String = String.Empty

    Property Indirizzo() As String
        Get
            Return _Indirizzo
        End Get
        Set(ByVal value As String)

            If value <> _Indirizzo Then _Indirizzo = value

        End Set
    End Property

    Private _CAP As String = String.Empty

    Property CAP() As String
        Get
            Return _CAP
        End Get
        Set(ByVal value As String)

            If value <> _CAP Then _CAP = value

        End Set
    End Property

    Private _Citta As String = String.Empty

    Property Citta() As String
        Get
            Return _Citta
        End Get
        Set(ByVal value As String)

            If value <> _Citta Then _Citta = value

        End Set
    End Property

    Private _Provincia As String = String.Empty

    Property Provincia() As String
        Get
            Return _Provincia
        End Get
        Set(ByVal value As String)

            If value <> _Provincia Then _Provincia = value

        End Set
    End Property

    Private _Nazione As String = String.Empty

    Property Nazione() As String
        Get
            Return _Nazione
        End Get
        Set(ByVal value As String)

            If value <> _Nazione Then _Nazione = value

        End Set
    End Property

    Private _SitoWeb As String = String.Empty

    Property SitoWeb() As String
        Get
            Return _SitoWeb
        End Get
        Set(ByVal value As String)

            ' Assigns without comparing first, unlike the other text properties; the stored value
            ' is the same either way.
            _SitoWeb = value

        End Set
    End Property

    Private _Richieste As String = String.Empty

    Property Richieste() As String
        Get
            Return _Richieste
        End Get
        Set(ByVal value As String)

            If value <> _Richieste Then _Richieste = value

        End Set
    End Property

    Private _TitolareCognomeNome As String = String.Empty

    Property TitolareCognomeNome() As String
        Get
            Return _TitolareCognomeNome
        End Get
        Set(ByVal value As String)

            If value <> _TitolareCognomeNome Then _TitolareCognomeNome = value

        End Set
    End Property

    Private _TitolareLuogoNascita As String = String.Empty

    Property TitolareLuogoNascita() As String
        Get
            Return _TitolareLuogoNascita
        End Get
        Set(ByVal value As String)

            If value <> _TitolareLuogoNascita Then _TitolareLuogoNascita = value

        End Set
    End Property

    ''' <summary>
    ''' Date.MinValue stands for "no birth date". Read maps a null column to the same value, and
    ''' Write stores it as is.
    ''' </summary>
    Private _TitolareDataNascita As Date = Date.MinValue

    Property TitolareDataNascita() As Date
        Get
            Return _TitolareDataNascita
        End Get
        Set(ByVal value As Date)

            If value <> _TitolareDataNascita Then _TitolareDataNascita = value

        End Set
    End Property

    Private _TitolareResidenza As String = String.Empty

    Property TitolareResidenza() As String
        Get
            Return _TitolareResidenza
        End Get
        Set(ByVal value As String)

            If value <> _TitolareResidenza Then _TitolareResidenza = value

        End Set
    End Property


    Private _TitolareCodiceFiscale As String = String.Empty

    Property TitolareCodiceFiscale() As String
        Get
            Return _TitolareCodiceFiscale
        End Get
        Set(ByVal value As String)

            If value <> _TitolareCodiceFiscale Then _TitolareCodiceFiscale = value

        End Set
    End Property


    ''' <summary>
    ''' These mail settings reach the file only in encrypted form, in the second table that Write
    ''' builds.
    ''' </summary>
    Private _EmailSend_Dominio As String = String.Empty

    Property EmailSend_Dominio() As String
        Get
            Return _EmailSend_Dominio
        End Get
        Set(ByVal value As String)

            If value <> _EmailSend_Dominio Then _EmailSend_Dominio = value

        End Set
    End Property

    Private _EmailSend_Username As String = String.Empty

    Property EmailSend_Username() As String
        Get
            Return _EmailSend_Username
        End Get
        Set(ByVal value As String)

            If value <> _EmailSend_Username Then _EmailSend_Username = value

        End Set
    End Property

    ''' <summary>
    ''' Encrypted with the rest of the settings in column B1A and restored by ReadEmailSend after
    ''' the key is rebuilt.
    ''' </summary>
    Private _EmailSend_Password As String = String.Empty

    Property EmailSend_Password() As String
        Get
            Return _EmailSend_Password
        End Get
        Set(ByVal value As String)

            If value <> _EmailSend_Password Then _EmailSend_Password = value

        End Set
    End Property

    Private _EmailSend_Sender As String = String.Empty

    Property EmailSend_Sender() As String
        Get
            Return _EmailSend_Sender
        End Get
        Set(ByVal value As String)

            If value <> _EmailSend_Sender Then _EmailSend_Sender = value

        End Set
    End Property

    ''' <summary>
    ''' Stored as its CStr text ("True" or "False") and parsed back with CBool on reading.
    ''' </summary>
    Private _EmailSend_IsPostaCertificata As Boolean = False

    Property EmailSend_IsPostaCertificata() As Boolean
        Get
            Return _EmailSend_IsPostaCertificata
        End Get
        Set(ByVal value As Boolean)

            _EmailSend_IsPostaCertificata = value

        End Set
    End Property

    ''' <summary>
    ''' Stays 0 until a stored port is decrypted or a caller sets one.
    ''' </summary>
    Private _EmailSend_Porta As Integer = 0

    Property EmailSend_Porta() As Integer
        Get
            Return _EmailSend_Porta
        End Get
        Set(ByVal value As Integer)

            _EmailSend_Porta = value

        End Set
    End Property

End Class

''' <summary>
''' Groups the same seven values that Write stores in the key table (the key material plus six
''' settings), each held as a byte array.
''' </summary>
Public Class EmailSend

    Property Key() As Byte()
    Property Dominio() As Byte()
    Property Username() As Byte()
    Property Password() As Byte()
    Property Sender() As Byte()
    Property IsPostaCertificata() As Byte()
    Property Porta() As Byte()

End Class
