''' <summary>
''' Button column that holds the settings for a file search: the dialog title, the standard path,
''' the path the user last picked and the column showing the file name.
''' </summary>
Public Class MyDataGridFileSearchColumn
    Inherits MyDataGridTextColumn

#Region "Variabili"
    Private _OpenFileDialogTitle As String
    Private _FilesPath As String
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, meaning no folder has been picked yet. The
    ''' other fields start as Nothing.
    ''' </summary>
    Private _FilesPath_UserLastSelected As String = String.Empty
    ''' <summary>
    ''' Only a reference: this class never creates the column, so it stays Nothing until a caller
    ''' assigns it.
    ''' </summary>
    Private _MyColFile As MyDataGridTextColumn
#End Region

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        Allineamento = valAllineamento.Centro
        ButtonStyle = True
        Locked = True
        ' Width scales with the shared screen factor, as in the delete-row column. For example, a
        ' factor of 1.5 gives 30.
        Width = 20 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo
    End Sub
#End Region

#Region "Proprietà"
    ''' <summary>
    ''' Titolo della Finestra che permette di cercare e selezionare il File
    ''' </summary>
    ''' <value>Titolo della Finestra </value>
    ''' <remarks></remarks>
    Public Property OpenFileDialogTitle() As String
        Get
            Return _OpenFileDialogTitle
        End Get
        Set(ByVal Value As String)
            _OpenFileDialogTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Proprietà che rappresenta il percorso impostato in ConfigPercorsi dove il File deve essere posizionato
    ''' </summary>
    ''' <value>Percorso Impostato</value>
    ''' <remarks></remarks>
    Public Property FilesPath() As String
        Get
            Return _FilesPath
        End Get
        Set(ByVal Value As String)
            _FilesPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Proprietà che serve a mantenere il percorso selezionato da Utente.
    ''' </summary>
    ''' <value>Percorso selezionato dall'utente</value>
    ''' <remarks>Se non ci sono file nel percorso Standard viene aperto 
    ''' il motore di ricerca posizionandolo qui.Una volta individuato il file da inserire
    ''' se diverso da Standard, il percorso viene memorizzato come Proprietà FilesPath_UserLastSelected
    ''' Questo serve per aprire direttamente il percorso utilizzato dall'utente alla successiva apertura.</remarks>
    Public Property FilesPath_UserLastSelected() As String
        Get
            Return _FilesPath_UserLastSelected
        End Get
        Set(ByVal Value As String)
            _FilesPath_UserLastSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' Proprietà che rappresenta la colonna del DataGrid dove viene visualizzato il nome del File
    ''' </summary>
    ''' <value>Colonna DataGrid</value>
    ''' <remarks></remarks>
    Public Property MyColFile() As MyDataGridTextColumn
        Get
            Return _MyColFile
        End Get
        Set(ByVal Value As MyDataGridTextColumn)
            _MyColFile = Value
        End Set
    End Property
#End Region

End Class
