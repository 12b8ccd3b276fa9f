''' <summary>
''' Lists the two export output formats: Word has value 0 and Pdf has value 1.
''' </summary>
Public Enum constExportFormat
    Word
    Pdf
End Enum
