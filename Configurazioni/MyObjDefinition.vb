' Shared UI settings for the whole program, kept in a module: fonts and standard control sizes
' scaled by the screen factors from Constants, renderer and theme objects, a default back color,
' and a holder for the active control and its old value. SetBackground gives one control the
' common look. It uses Sfondo.jpg from the current directory as a background image when that file
' exists, and plain colors otherwise.
Imports System.Drawing
Imports VIBlend.Utilities
Imports VIBlend.WinForms.Controls

Public Module MyObjDefinition
    ''' <summary>
    ''' Must stay declared before FontStd, WidthStd and HeightStd: module fields initialize in
    ''' declaration order, and those classes read Constants.Screen in their field initializers.
    ''' </summary>
    Public ReadOnly Property Constants As New ConstantsClass
    Public ReadOnly FontStd As New tFont
    ''' <summary>
    ''' Point sizes are multiplied by a screen factor, so 10 pt with a factor of 1.2 becomes 12 pt.
    ''' Form uses the width factor and most others the height factor, while Label, CheckBox, Button
    ''' and RadioButton keep fixed sizes.
    ''' </summary>
    Public Class tFont
        Public ReadOnly Form As Font = New Font("Verdana", 10 * Constants.Screen.Width_FattoreMoltiplicativo, FontStyle.Bold, GraphicsUnit.Point)
        Public ReadOnly Menu As Font = New Font("Trebuchet MS", 8 * Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly Label As Font = New Font("Trebuchet MS", 11, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly TextBox As Font = New Font("Trebuchet MS", 10 * Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly PdfViewer As Font = New Font("Trebuchet MS", 10 * Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly MonthCalendar As Font = New Font("Trebuchet MS", 9 * Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly ComboBox As Font = New Font("Trebuchet MS", 10 * Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly CheckBox As Font = New Font("Trebuchet MS", 11, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly Button As Font = New Font("Trebuchet MS", 10, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly TreeView As Font = New Font("Trebuchet MS", 9 * Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly GridHeading As Font = New Font("Verdana", 9 * Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly GridRow As Font = New Font("Verdana", 9 * Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly Panel As Font = New Font("Trebuchet MS", 9 * Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
        Public ReadOnly RadioButton As Font = New Font("Trebuchet MS", 9, FontStyle.Regular, GraphicsUnit.Point)
    End Class

    Public ReadOnly WidthStd As New tWidth
    ''' <summary>
    ''' Pixel sizes scale the same way and are rounded by CInt, so a button width of 80 with a width
    ''' factor of 1.25 gives 100.
    ''' </summary>
    Public Class tWidth
        Public ReadOnly Button As Integer = CInt(80 * Constants.Screen.Width_FattoreMoltiplicativo)
    End Class

    Public ReadOnly HeightStd As New tHeight
    Public Class tHeight
        Public ReadOnly Button As Integer = CInt(28 * Constants.Screen.Height_FattoreMoltiplicativo)
        Public ReadOnly TextBox As Integer = CInt(25 * Constants.Screen.Height_FattoreMoltiplicativo)
        Public ReadOnly GridCaption As Integer = CInt(17 * Constants.Screen.Height_FattoreMoltiplicativo)
        Public ReadOnly GridRow As Integer = CInt(17 * Constants.Screen.Height_FattoreMoltiplicativo)
    End Class

    Public ReadOnly RendererStyle As New DevComponents.DotNetBar.Rendering.Office2007Renderer
    ReadOnly RenderTable As New DevComponents.DotNetBar.Rendering.Office2007ColorTable
    Public ReadOnly DefaultBackColor As Color = Color.GhostWhite

    Public ReadOnly objActiveControl As New clsActiveControl
    Public Class clsActiveControl
        Public Oggetto As Control
        Public OldValue As String
    End Class

    Public ReadOnly vTheme As ControlTheme = ControlTheme.GetDefaultTheme(VIBLEND_THEME.OFFICE2010BLACK)
    Public ReadOnly vRoundedCornersRadius As Integer = 6 'Imposta il raggio degli arrotondamenti
    Public ReadOnly ChechedStandardColor As Color = Color.Green 'Standard del colore quando il controllo check box è selezionato

    ''' <summary>
    ''' The background file is loaded again on every call, so each styled control gets its own Image
    ''' instance, which keeps the file open while it lives.
    ''' </summary>
    Public Sub SetBackground(ByVal objControl As Control)
        Dim BackImage As Image = Nothing
        Dim NomeSfondo As String = My.Computer.FileSystem.CurrentDirectory & "\Sfondo.jpg"
        If IO.File.Exists(NomeSfondo) Then
            ' Backslashes are swapped for the platform separator before loading.
            BackImage = System.Drawing.Image.FromFile(NomeSfondo.Replace("\"c, IO.Path.DirectorySeparatorChar))
        End If
        With objControl
            ' Text boxes get the double light-gray border whether or not a background image
            ' exists.
            If TypeOf objControl Is MyTextBox Then
                With CType(objControl, MyTextBox).Border
                    .Border = DevComponents.DotNetBar.eStyleBorderType.Double
                    .BorderWidth = 2
                    .BorderColor = Color.LightGray
                    .BorderColor2 = Color.LightGray
                End With
            End If

            ' With an image, forms and labels stretch it, while picture boxes and text boxes take
            ' none and the loaded image is disposed. Every other control, panels included,
            ' stretches it as BackgroundImage, and panels also drop their border.
            If BackImage IsNot Nothing Then
                If TypeOf objControl Is MyForm Then
                    With CType(objControl, Form)
                        .BackgroundImage = BackImage
                        .BackgroundImageLayout = ImageLayout.Stretch
                    End With
                ElseIf TypeOf objControl Is MyLabel Then
                    With CType(objControl, MyLabel)
                        .BackgroundStyle.BackgroundImage = BackImage
                        .BackgroundImageLayout = ImageLayout.Stretch
                    End With
                ElseIf TypeOf objControl Is PictureBox OrElse TypeOf objControl Is MyTextBox Then
                    'Non operare
                    BackImage.Dispose()
                Else
                    If TypeOf objControl Is MyPanel Then
                        With CType(objControl, MyPanel)
                            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
                            .Style.BackgroundImagePosition = CType(7, DevComponents.DotNetBar.eStyleBackgroundImage)
                        End With

                    End If
                    .BackgroundImage = BackImage
                    .BackgroundImageLayout = ImageLayout.Stretch
                End If
            Else
                ' Without an image, panels get a rounded blue solid border over DefaultBackColor,
                ' text boxes are left untouched, and every other control only takes
                ' DefaultBackColor.
                If TypeOf objControl Is MyPanel Then
                    With CType(objControl, MyPanel)
                        .BackColor = DefaultBackColor
                        With .Style
                            .BorderWidth = 1
                            .BorderColor = Color.Blue
                            .BackColorGradientAngle = 90
                            .Border = DevComponents.DotNetBar.eStyleBorderType.Solid
                            .CornerDiameter = 4
                            .CornerType = DevComponents.DotNetBar.eCornerType.Rounded
                            .TextColor = Color.MediumBlue
                        End With
                    End With
                ElseIf TypeOf objControl Is MyTextBox Then
                    'Non effettuare operazioni
                Else
                    .BackColor = DefaultBackColor
                End If
            End If
        End With
    End Sub
End Module
