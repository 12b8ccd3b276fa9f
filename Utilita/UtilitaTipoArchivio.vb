''' <summary>
''' Archivio che ExportArchivi elenca ed esporta.
''' </summary>
Public Enum UtilitaTipoArchivio
    Clienti
End Enum
