' Stand-in for the System.Windows.Forms.Calendar control (only used as a base class, never shown):
' a UserControl keeping its settings.
Namespace System.Windows.Forms.Calendar
    Public Class Calendar : Inherits UserControl
        Public Property ItemsTimeFormat As String
        Public Property AllowItemEdit As Boolean
    End Class
End Namespace
