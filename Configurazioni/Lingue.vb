' Reads the language list and the translated texts from Lingue.xml in the XML folder of
' ConfigurazioniSoftware. Load returns each language as an ID and name pair, or an empty list when
' the file is missing. LoadDescrizioni first reads the Lingue table to find which numbered column
' holds the user's language. It then reads the Descrizioni table with only that column and returns
' the texts keyed by index.
Imports FunzioniComuni

Public Class Lingue
    ''' <summary>
    ''' Indici dei testi "HELP" e "OK" (come StandardDescriptions.Help e .OK).
    ''' </summary>
    Public Const HELP_DESCRIZIONE As Integer = 146
    Public Const BUTTON_OK_DESCRIZIONE As Integer = 47
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    Private ReadOnly FunzioniFiles As New GestioneFiles
    Private ReadOnly NomeXML As String = "Lingue.xml"

    Private ReadOnly Property FileArchivio() As String
        Get
            Return ConfigurazioniSoftware.PercorsoFilesXML & NomeXML
        End Get
    End Property

    Public Function Load() As List(Of GenericListClass)
        Dim dtTemp As DataTable
        Dim lista As New List(Of GenericListClass)

        If FunzioniFiles.File.TestaEsistenza(FileArchivio) Then
            dtTemp = New DataTable
            With dtTemp.Columns
                .Add("Progressivo", GetType(Integer))
                .Add("Lingua", GetType(String))
            End With
            dtTemp.TableName = "Lingue"

            Dim Lingue As New List(Of DataTable)
            Lingue.Add(dtTemp)
            ConfigurazioniSoftware.FastOpenXml(Lingue, FileArchivio)

            For Each LinguaDRV As DataRow In dtTemp.Rows
                Dim G As New GenericListClass
                G.ID = CInt(LinguaDRV("Progressivo"))
                ' "LINGUA" finds the column named Lingua because DataTable column lookup ignores
                ' case when there is no exact match.
                G.Descrizione = LinguaDRV("LINGUA").ToString.Trim
                lista.Add(G)
            Next
            dtTemp.Dispose()
        End If
        Return lista
    End Function

    Public Function LoadDescrizioni() As Dictionary(Of Integer, String)
        Dim ret As New Dictionary(Of Integer, String)
        Dim dtLingue As New DataTable
        Dim dtDescrizioni As New DataTable

        With dtLingue.Columns
            .Add("Progressivo", GetType(Integer))
            .Add("Lingua", GetType(String))
        End With
        dtLingue.TableName = "Lingue"

        Dim Aree As New List(Of DataTable)
        Aree.Add(dtLingue)
        ConfigurazioniSoftware.FastOpenXml(Aree, FileArchivio)

        Dim strLingua As String = String.Empty
        For Each dr As DataRow In dtLingue.Rows
            ' The comparison ignores case. A user language of "italiano" matches a row "Italiano"
            ' with Progressivo 2, which gives the column name Lingua2.
            If dr("LINGUA").ToString.ToUpper = ConfigurazioniSoftware.CurrentOptions.LinguaUtente.ToUpper Then
                strLingua = "Lingua" & dr("Progressivo").ToString
                Exit For
            End If
        Next
        ' When no language matches, the texts come from the first language column.
        If strLingua = String.Empty Then strLingua = "Lingua1"

        With dtDescrizioni.Columns
            .Add("Progressivo", GetType(Integer))
            ' The table is built with only Progressivo and the chosen language column before it is
            ' filled from the file.
            .Add(strLingua, GetType(String))
        End With
        dtDescrizioni.TableName = "Descrizioni"

        Aree.Clear()
        Aree.Add(dtDescrizioni)
        ConfigurazioniSoftware.FastOpenXml(Aree, FileArchivio)

        For Each drDescr As DataRow In dtDescrizioni.Rows
            ' A repeated Progressivo makes Dictionary.Add throw, and an empty Progressivo fails in
            ' CInt.
            ret.Add(CInt(drDescr("Progressivo")), drDescr(strLingua).ToString)
        Next
        dtLingue.Dispose()
        dtDescrizioni.Dispose()
        Return ret
    End Function
End Class
