' Stand-in for VIBlend WinForms controls: vButton and vRadioButton on the WinForms Button and
' RadioButton; the theme settings are kept and have no visual effect.
Namespace VIBlend.Utilities
    Public Enum VIBLEND_THEME : OFFICE2010BLACK : End Enum

    Public Class ControlTheme
        Public Shared Function GetDefaultTheme(theme As VIBLEND_THEME) As ControlTheme
            Return New ControlTheme
        End Function
    End Class
End Namespace

Namespace VIBlend.WinForms.Controls
    Public Class vButton : Inherits Button
        Public Property TextWrap As Boolean
        Public Property Theme As Utilities.ControlTheme
        Public Property RoundedCornersRadius As Integer
    End Class

    Public Class vRadioButton : Inherits RadioButton
        Public Property Theme As Utilities.ControlTheme
        Public Property UseThemeCheckMarkColors As Boolean
        Public Property CheckMarkColor As Color
    End Class
End Namespace
