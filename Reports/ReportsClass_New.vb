''' <summary>
''' Holds plain settings passed to reports. clsCampoReport describes one report field by its data
''' column, label index, field kind and whether to suppress it when it has no value, defaulting to
''' empty, 0, Standard and False. ImageClass loads a picture from a path and caches its pixel width
''' and height. If the file check fails, Image stays Nothing and both sizes stay 0.
''' </summary>
Public Class clsCampoReport
    Private _DataField As String = String.Empty
    Private _LabelIndex As Integer = 0
    Private _Tipo As TipoCampoReport = TipoCampoReport.Standard
    Private _SuppressIfNoValue As Boolean = False

    Public Property DataField() As String
        Get
            Return _DataField
        End Get
        Set(ByVal value As String)
            _DataField = value
        End Set
    End Property

    Public Property LabelIndex() As Integer
        Get
            Return _LabelIndex
        End Get
        Set(ByVal value As Integer)
            _LabelIndex = value
        End Set
    End Property

    Public Property Tipo() As TipoCampoReport
        Get
            Return _Tipo
        End Get
        Set(ByVal value As TipoCampoReport)
            _Tipo = value
        End Set
    End Property

    Public Property SuppressIfNoValue() As Boolean
        Get
            Return _SuppressIfNoValue
        End Get
        Set(ByVal value As Boolean)
            _SuppressIfNoValue = value
        End Set
    End Property
End Class
Public Class ImageClass
    Private dimWidth As Integer
    Private dimHeight As Integer
    Private _Image As Image = Nothing
    Public ReadOnly Property Width As Integer
        Get
            Width = dimWidth
        End Get
    End Property

    Public ReadOnly Property Height As Integer
        Get
            Height = dimHeight
        End Get
    End Property

    Public ReadOnly Property Image As Image
        Get
            Return _Image
        End Get
    End Property

    Public Sub New(ByVal FileName As String)
        If New FunzioniComuni.GestioneFiles().File.TestaEsistenza(FileName) = True Then
            ' Backslashes become the platform's directory separator, so paths stored in Windows
            ' style also load where the separator is a forward slash.
            _Image = System.Drawing.Image.FromFile(FileName.Replace("\"c, IO.Path.DirectorySeparatorChar))
            dimWidth = _Image.Width
            dimHeight = _Image.Height
        End If
    End Sub
End Class
