' Stand-in for the scanner device (the TWAIN/WIA driver behind Scanner.Scan): no scanner is
' attached, so the device has one source and gives a page image from a file: the file named in
' Pagina if set, otherwise one the user picks.
Namespace ScannerDevice
    Public Class Dispositivo
        Public Shared Property Pagina As String = String.Empty

        Public Shared Function Sorgenti() As String()
            Return {"Scanner (immagine da file)"}
        End Function

        ''' <summary>Acquires one page from Sorgente; Nothing when the user cancels.</summary>
        Public Shared Function Acquisisci(ByVal Sorgente As String) As Image
            Dim FilePagina As String = Pagina
            If FilePagina.Length = 0 Then
                Using Scelta As New OpenFileDialog With {.Title = Sorgente, .Filter = "Immagini|*.jpg;*.jpeg;*.png;*.bmp;*.gif;*.tif;*.tiff"}
                    If Scelta.ShowDialog() <> DialogResult.OK Then Return Nothing
                    FilePagina = Scelta.FileName
                End Using
            End If
            Using Originale As Image = Image.FromFile(FilePagina)
                Return New Bitmap(Originale)
            End Using
        End Function
    End Class
End Namespace
