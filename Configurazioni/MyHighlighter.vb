' Highlighter that sets its license key and orange focus highlight on creation.
Imports DevComponents.DotNetBar.Validator

Public Class MyHighlighter
    Inherits Highlighter
    Public Sub New()
        Me.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY" : Me.FocusHighlightColor = eHighlightColor.Orange
    End Sub
End Class
