''' <summary>
''' Builds fixed, localized lookup lists for the user interface, and holds a few small data classes.
''' Each Load function of GlobalCollections creates a new List of GenericListClass rows. Each row
''' gets either an integer ID or a string Key, plus a Descrizione. Except in LoadOre, that
''' Descrizione is read from ConfigurazioniSoftware.DescrizioniInLingua at a fixed index, so
''' ConfigurazioniSoftware must be assigned before those functions are called. GenericListClass is
''' the shared row shape, AllegatoClass pairs a description with a file name, and ImageClass reads
''' an image file's size and scales it so its longer side matches a requested length.
''' </summary>
Public Class GlobalCollections

    ''' <summary>
    ''' Shared by every Load function except LoadOre. It stays Nothing until the property is set,
    ''' and reading DescrizioniInLingua through it before then raises a NullReferenceException.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    ''' <summary>
    ''' Returns twelve rows with ID 1 to 12 in calendar order. The text indexes run consecutively
    ''' from 69 to 80, so month n uses index 68 + n.
    ''' </summary>
    Public Function LoadMesi() As Generic.List(Of GenericListClass)

        Dim ListaMesi As New Generic.List(Of GenericListClass)
        Dim rowMesi As GenericListClass

        rowMesi = New GenericListClass
        rowMesi.ID = 1
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(69) ' Gennaio
        ListaMesi.Add(rowMesi)

        rowMesi = New GenericListClass
        rowMesi.ID = 2
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(70) ' Febbraio
        ListaMesi.Add(rowMesi)

        rowMesi = New GenericListClass
        rowMesi.ID = 3
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(71) ' Marzo
        ListaMesi.Add(rowMesi)

        rowMesi = New GenericListClass
        rowMesi.ID = 4
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(72) ' Aprile
        ListaMesi.Add(rowMesi)

        rowMesi = New GenericListClass
        rowMesi.ID = 5
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(73) ' Maggio
        ListaMesi.Add(rowMesi)

        rowMesi = New GenericListClass
        rowMesi.ID = 6
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(74) ' Giugno
        ListaMesi.Add(rowMesi)

        rowMesi = New GenericListClass
        rowMesi.ID = 7
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(75) ' Luglio
        ListaMesi.Add(rowMesi)

        rowMesi = New GenericListClass
        rowMesi.ID = 8
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(76) ' Agosto
        ListaMesi.Add(rowMesi)

        rowMesi = New GenericListClass
        rowMesi.ID = 9
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(77) ' Settembre
        ListaMesi.Add(rowMesi)

        rowMesi = New GenericListClass
        rowMesi.ID = 10
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(78) ' Ottobre
        ListaMesi.Add(rowMesi)

        rowMesi = New GenericListClass
        rowMesi.ID = 11
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(79) ' Novembre
        ListaMesi.Add(rowMesi)

        rowMesi = New GenericListClass
        rowMesi.ID = 12
        rowMesi.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(80) ' Dicembre
        ListaMesi.Add(rowMesi)

        Return ListaMesi

    End Function

    ''' <summary>
    ''' With SoloMese = True only the K1 and K6 entries are returned. Otherwise all eight tokens
    ''' follow in the order K1, K6, K2, K3, K8, K4, K5, K7, which is not numeric. Key holds the
    ''' literal token and Descrizione holds the localized label wrapped in the same &lt;&lt;
    ''' &gt;&gt; markers.
    ''' </summary>
    Public Function LoadParametriCorpoFattura(Optional SoloMese As Boolean = False) As Generic.List(Of GenericListClass)
        Dim Lista As New Generic.List(Of GenericListClass)
        Dim Row As GenericListClass

        'Get parametri
        Row = New GenericListClass
        Row.Key = "<<K1>>"
        Row.Descrizione = "<<" & Me.ConfigurazioniSoftware.DescrizioniInLingua(124) & ">>"
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "<<K6>>"
        Row.Descrizione = "<<" & Me.ConfigurazioniSoftware.DescrizioniInLingua(256) & ">>"
        Lista.Add(Row)

        If SoloMese = False Then
            Row = New GenericListClass
            Row.Key = "<<K2>>"
            Row.Descrizione = "<<" & Me.ConfigurazioniSoftware.DescrizioniInLingua(125) & ">>"
            Lista.Add(Row)

            Row = New GenericListClass
            Row.Key = "<<K3>>"
            Row.Descrizione = "<<" & Me.ConfigurazioniSoftware.DescrizioniInLingua(126) & ">>"
            Lista.Add(Row)

            Row = New GenericListClass
            Row.Key = "<<K8>>"
            Row.Descrizione = "<<" & Me.ConfigurazioniSoftware.DescrizioniInLingua(1485) & ">>"
            Lista.Add(Row)

            Row = New GenericListClass
            Row.Key = "<<K4>>"
            Row.Descrizione = "<<" & Me.ConfigurazioniSoftware.DescrizioniInLingua(830) & ">>"
            Lista.Add(Row)

            Row = New GenericListClass
            Row.Key = "<<K5>>"
            Row.Descrizione = "<<" & Me.ConfigurazioniSoftware.DescrizioniInLingua(831) & ">>"
            Lista.Add(Row)

            Row = New GenericListClass
            Row.Key = "<<K7>>"
            Row.Descrizione = "<<" & Me.ConfigurazioniSoftware.DescrizioniInLingua(1285) & ">>"
            Lista.Add(Row)
        End If

        Return Lista
    End Function

    ''' <summary>
    ''' Returns two tokens, K1 and K2. They reuse the key strings of LoadParametriCorpoFattura but
    ''' point at different label indexes, so the same key carries different text depending on which
    ''' list it came from.
    ''' </summary>
    Public Function LoadParametriPrefatturaSuFattura(Optional SoloMese As Boolean = False) As Generic.List(Of GenericListClass)
        Dim Lista As New Generic.List(Of GenericListClass)
        Dim Row As GenericListClass

        Row = New GenericListClass
        Row.Key = "<<K1>>"
        Row.Descrizione = "<<" & Me.ConfigurazioniSoftware.DescrizioniInLingua(1089) & ">>"
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "<<K2>>"
        Row.Descrizione = "<<" & Me.ConfigurazioniSoftware.DescrizioniInLingua(1090) & ">>"
        Lista.Add(Row)

        Return Lista
    End Function

    ''' <summary>
    ''' Produces 48 half-hour slots from 00:00 to 23:30, with Key and Descrizione set to the same
    ''' text.
    ''' </summary>
    Public Function LoadOre() As Generic.List(Of GenericListClass)
        Dim Lista As New Generic.List(Of GenericListClass)
        Dim Row As GenericListClass
        Dim FS As New FunzioniComuni.FormattaStringhe

        ' Steps of 0.5 are exact in binary floating point, so i reaches 23.5 exactly, adds that
        ' slot, and the loop ends when i becomes 24.
        Dim i As Double = 0
        Do
            Row = New GenericListClass
            With Row
                ' Whole hours come from Floor(i), and the fractional part times 60 gives 0 or 30
                ' minutes. For i = 9.5 the strings handed to Stringa_Destra are "09" and "030",
                ' each with width 2, and the two results are joined by a colon.
                .Key = FS.Stringa_Destra("0" & Math.Floor(i).ToString, 2) & ":" & FS.Stringa_Destra("0" & ((i - Math.Floor(i)) * 60).ToString, 2)
                .Descrizione = .Key
            End With
            Lista.Add(Row)

            i = i + 0.5

        Loop Until i > 23.5

        Return Lista

    End Function

    ''' <summary>
    ''' Returns three fixed movement types with IDs 1 to 3, using label indexes 1091 to 1093 in the
    ''' same order.
    ''' </summary>
    Public Function LoadMovimentiTipo() As Generic.List(Of GenericListClass)

        Dim ListaMovimenti As New Generic.List(Of GenericListClass)
        Dim rowMovimenti As GenericListClass

        rowMovimenti = New GenericListClass
        rowMovimenti.ID = 1
        rowMovimenti.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1091) ' Movimento su Archivio
        ListaMovimenti.Add(rowMovimenti)

        rowMovimenti = New GenericListClass
        rowMovimenti.ID = 2
        rowMovimenti.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1092) ' Fattura consegnata
        ListaMovimenti.Add(rowMovimenti)

        rowMovimenti = New GenericListClass
        rowMovimenti.ID = 3
        rowMovimenti.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1093) ' Fattura non consegnata
        ListaMovimenti.Add(rowMovimenti)

        Return ListaMovimenti

    End Function

    ''' <summary>
    ''' Returns 62 rows, or 63 when AlsoFromOpzioni is True; in that case the entry with Key "0"
    ''' comes first. Next comes "UC", then 31 keys ending in C and 31 ending in S for days 1 to 31.
    ''' </summary>
    Public Function LoadGiorniFatturazione(Optional ByVal AlsoFromOpzioni As Boolean = False) As Generic.List(Of GenericListClass)
        Dim Lista As New Generic.List(Of GenericListClass)
        Dim Row As GenericListClass
        Dim FS As New FunzioniComuni.FormattaStringhe

        If AlsoFromOpzioni = True Then
            Row = New GenericListClass
            With Row
                .Key = "0"
                .Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1158) '"Da opzioni"
            End With
            Lista.Add(Row)
        End If

        Row = New GenericListClass
        With Row
            .Key = "UC"
            .Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(51) '"Ultimo del mese"
        End With
        Lista.Add(Row)

        ' i is declared by the For statement itself as an Integer. The key puts one space before
        ' the day number and the description puts two, and each is passed with width 2. For day 7
        ' the strings passed are " 7" for the key, followed by "C", and "  7" for the label. Code
        ' comparing keys must use that same padded form.
        For i = 1 To 31
            Row = New GenericListClass
            With Row
                .Key = FS.Stringa_Destra(" " & i.ToString, 2) & "C"
                .Descrizione = FS.Stringa_Destra("  " & i.ToString, 2) & " " & Me.ConfigurazioniSoftware.DescrizioniInLingua(52) '"Del mese corrente"
            End With
            Lista.Add(Row)
        Next

        ' Built the same way as the loop above, but with the S suffix and label index 53, so the
        ' keys for a given day differ only in their last character.
        For i = 1 To 31
            Row = New GenericListClass
            With Row
                .Key = FS.Stringa_Destra(" " & i.ToString, 2) & "S"
                .Descrizione = FS.Stringa_Destra("  " & i.ToString, 2) & " " & Me.ConfigurazioniSoftware.DescrizioniInLingua(53) '"Del mese successivo"
            End With
            Lista.Add(Row)
        Next

        Return Lista

    End Function

    ''' <summary>
    ''' ID 0 is listed as an ordinary choice alongside 1 to 3, so a zero ID maps to a visible label
    ''' rather than to a missing row.
    ''' </summary>
    Public Function LoadDipendentiTipiAssunzione() As Generic.List(Of GenericListClass)

        Dim Lista As New Generic.List(Of GenericListClass)
        Dim Row As GenericListClass

        Row = New GenericListClass
        Row.ID = 0
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1178) ' Non definito
        Lista.Add(Row)

        Row = New GenericListClass
        Row.ID = 1
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1179) ' Tempo indeterminato
        Lista.Add(Row)

        Row = New GenericListClass
        Row.ID = 2
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1180) ' Apprendistato
        Lista.Add(Row)

        Row = New GenericListClass
        Row.ID = 3
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1181) ' Tempo determinato
        Lista.Add(Row)

        Return Lista

    End Function

    ''' <summary>
    ''' IDs 0 to 5 are contiguous, but the label indexes jump from 1219 to 1297. The link between an
    ''' ID and its text index is therefore not arithmetic and must be edited entry by entry.
    ''' </summary>
    Public Function LoadPeriodicitaVisite() As Generic.List(Of GenericListClass)

        Dim Lista As New Generic.List(Of GenericListClass)
        Dim Row As GenericListClass

        Row = New GenericListClass
        Row.ID = 0
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1215) ' Nessuna
        Lista.Add(Row)

        Row = New GenericListClass
        Row.ID = 1
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1218) ' Una volta all'anno
        Lista.Add(Row)

        Row = New GenericListClass
        Row.ID = 2
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1219) ' Due volte all'anno
        Lista.Add(Row)

        Row = New GenericListClass
        Row.ID = 3
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1297) ' 3 volte all'anno
        Lista.Add(Row)

        Row = New GenericListClass
        Row.ID = 4
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1298) ' 4 volte all'anno
        Lista.Add(Row)

        Row = New GenericListClass
        Row.ID = 5
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1299) ' 5 volte all'anno
        Lista.Add(Row)

        Return Lista

    End Function

    ''' <summary>
    ''' Returns seven exemption rows keyed by code. Callers receive them in list order, which puts
    ''' N6 first and N7 before N5, not in code order.
    ''' </summary>
    Public Function LoadIvaEsenzioni() As Generic.List(Of GenericListClass)

        Dim Lista As New Generic.List(Of GenericListClass)
        Dim Row As GenericListClass

        Row = New GenericListClass
        Row.Key = "N6"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1444)  'N6 Inversione contabile (es. reverse charge o IVA assolta in altro stato UE)
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "N1"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1439)  'N1 Escluse ex. art. 15 del DPR 633/1972
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "N2"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1440)  'N2 Non soggette
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "N3"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1441)  'N3 Non imponibili
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "N4"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1442) 'N4 Esenti
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "N7"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1445) 'N7 IVA assolta in altro stato UE (vendite a distanza ex art. 40 c. 3 e 4 e art. 41 c. 1 lett. b, DL 331/1993; prestazione di servizi di telecomunicazioni, tele-radiodiffusione ed elettronici ex art. 7-sexies lett. f, g, DPR 633/1972)
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "N5"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1443) 'N5 Regime del margine / IVA non esposta in fattura
        Lista.Add(Row)

        Return Lista


    End Function

    ''' <summary>
    ''' Returns twenty-two payment codes, MP01 to MP22. The list starts with MP05, MP02, MP01 and
    ''' MP12, then follows numeric order, skipping the codes already added.
    ''' </summary>
    Public Function LoadPagamentiTipo() As Generic.List(Of GenericListClass)

        Dim Lista As New Generic.List(Of GenericListClass)
        Dim Row As GenericListClass

        Row = New GenericListClass
        Row.Key = "MP05"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1329)  'MP05 – Bonifico
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "MP02"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1456)  'MP02 Assegno circolare
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "MP01"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1328)  'MP01 – Contanti
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "MP12"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1330)  'MP12 – RIBA
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "MP03"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1457)  'MP03 Vaglia cambiario
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "MP04"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1458)  'MP04 Assegno bancario
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "MP06"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1459)  'MP06 Assegno postale
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "MP07"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1460)  'MP07 Assegno a vuoto
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "MP08"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1461)  'MP08 Carta di credito
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "MP09"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1462)  'MP09 Carta di Debito
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "MP10"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1463) 'MP10  RID
        Lista.Add(Row)
        Row = New GenericListClass
        Row.Key = "MP11"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1464) 'MP11  RID utenze
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "MP13"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1465) 'MP13  MAV
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "MP14"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1466) 'MP14  Quietanza erario
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "MP15"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1467) 'MP15  Giroconto su conti di contabilità speciale
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "MP16"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1468) 'MP16  Domiciliazione bancaria
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "MP17"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1469) 'MP17  Domiciliazione postale
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "MP18"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1470) 'MP18  Bollettino di c/c postale
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "MP19"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1471) 'MP19  SDD
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "MP20"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1472) 'MP20  SDD - Bonifico
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "MP21"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1473) 'MP21  SDD - Assegno bancario
        Lista.Add(Row)

        Row = New GenericListClass
        Row.Key = "MP22"
        Row.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1474) 'MP22  Girofondo
        Lista.Add(Row)

        Return Lista


    End Function

End Class

''' <summary>
''' Row type for every list in GlobalCollections. Each list fills either ID or Key, and the field it
''' leaves alone stays at 0 or Nothing.
''' </summary>
Public Class GenericListClass

    Private _ID As Integer
    Private _Key As String
    Private _Descrizione As String

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            ' The comparison only skips assigning a value that is already stored; nothing else in
            ' the class depends on whether the value changed.
            If value <> _ID Then
                _ID = value
            End If
        End Set
    End Property

    Public Property Key As String
        Get
            Return _Key
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing as equal to an empty string, so assigning ""
            ' while _Key is Nothing leaves it Nothing. Descrizione behaves the same way.
            If value <> _Key Then
                _Key = value
            End If
        End Set
    End Property

    Public Property Descrizione As String
        Get
            Return _Descrizione
        End Get
        Set(value As String)
            If value <> _Descrizione Then
                _Descrizione = value
            End If
        End Set
    End Property

End Class

''' <summary>
''' Holds a description and a file name. Both start as String.Empty rather than Nothing, though the
''' setters still accept Nothing.
''' </summary>
Public Class AllegatoClass
    Private _Descrizione As String = String.Empty
    Private _FileName As String = String.Empty

    Public Property Descrizione As String
        Get
            Return _Descrizione
        End Get
        Set(value As String)
            _Descrizione = value
        End Set
    End Property

    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property


End Class

''' <summary>
''' Computes display dimensions for an image file, scaled so the longer side equals the requested
''' size while the aspect ratio is kept.
''' </summary>
Public Class ImageClass
    Inherits Object

    Private dimWidth As Integer
    Private dimHeight As Integer

    Private _Image As System.Drawing.Image

    Public ReadOnly Property Width() As Integer
        Get
            Return dimWidth
        End Get
    End Property

    Public ReadOnly Property Height() As Integer
        Get
            Return dimHeight
        End Get
    End Property

    Public ReadOnly Property Image As System.Drawing.Image
        Get
            Return _Image
        End Get
    End Property

    Public Sub New(FileName As String, DimensioneImmagine As Integer)
        MyBase.New()

        Dim coeffRidim As Double

        ' Backslashes are replaced with the platform's directory separator, so paths written with
        ' \ also resolve where the separator is /. Image.FromFile keeps the file locked until the
        ' image is disposed.
        _Image = System.Drawing.Image.FromFile(FileName.Replace("\"c, IO.Path.DirectorySeparatorChar))
        ' Only the width and height are needed, so the image is disposed right after they are
        ' read. The Finally block releases the file even if reading the size throws.
        Try
            dimWidth = _Image.Width
            dimHeight = _Image.Height
        Finally
            _Image.Dispose()
        End Try

        ' The longer side becomes DimensioneImmagine and the other side is scaled by the same
        ' ratio. For an 800 x 600 file at size 200 the ratio is 0.25, giving 200 x 150. A square
        ' image takes the Else branch, where both sides end up equal to the requested size.
        If dimWidth > dimHeight Then
            coeffRidim = DimensioneImmagine / dimWidth
            dimWidth = DimensioneImmagine
            ' CInt rounds halves to the nearest even integer. A 1000 x 325 file at size 100 gives
            ' a height of 32.5, which rounds to 32.
            dimHeight = CInt(dimHeight * coeffRidim)
        Else
            coeffRidim = DimensioneImmagine / dimHeight
            dimWidth = CInt(dimWidth * coeffRidim)
            dimHeight = DimensioneImmagine
        End If

    End Sub
End Class
